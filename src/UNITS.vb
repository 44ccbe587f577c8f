''' <summary>
''' Builds two parallel tables for every displayed quantity: a unit label and a scaling factor for
''' each of three unit systems. Setup_Units fills both tables, so it must run before any code reads
''' them; until then every label is Nothing and every factor is 0. A cell at the same row and column
''' in chaUnits and fpaCon belongs to the same quantity and system. Within a row, the ratio between
''' two factors is the ratio between their units. The G_UNITS_ constants name some row numbers, and
''' Convert_Temp handles absolute temperature, whose zero offset a single factor cannot express.
''' </summary>
Module UNITS

    ''' <summary>
    ''' Rows 1 to 27 are quantities and columns 1 to 3 are unit systems. Column 1 uses metric
    ''' labels, column 2 imperial labels, and column 3 metric labels with kgf and kcal. Row 0 and
    ''' column 0 are never filled.
    ''' </summary>
    Public chaUnits(27, 3) As String

    ''' <summary>
    ''' Factors are paired cell for cell with chaUnits, so a new quantity needs a label and a factor
    ''' at the same index in both tables.
    ''' </summary>
    Public fpaCon(27, 3) As Single

    ''' <summary>
    ''' These are row numbers in both tables; for example, row 6 holds the mm and in labels and
    ''' their factors.
    ''' </summary>
    Public Const G_UNITS_TEMP As Int16 = 2
    Public Const G_UNITS_LENGTH As Int16 = 6
    Public Const G_UNITS_MASS As Int16 = 13



    Public Const G_UNITS_VOL As Int16 = 22
    Public Const G_UNITS_PABS As Int16 = 23


    Public Sub Setup_Units()

        Dim intUnits As Integer, intSystem As Integer

        '=========================================================================
        'UNIT LABELS
        '=========================================================================

        chaUnits(1, 1) = "kg/h"
        chaUnits(1, 2) = "lb/h"
        chaUnits(1, 3) = "kg/h"

        chaUnits(G_UNITS_TEMP, 1) = "C"
        chaUnits(G_UNITS_TEMP, 2) = "F"
        chaUnits(G_UNITS_TEMP, 3) = "C"

        chaUnits(3, 1) = "bar"
        chaUnits(3, 2) = "psi"
        chaUnits(3, 3) = "kgf/cm2"

        chaUnits(4, 1) = "W/m2 K"
        ' Character code 176 is the degree sign, used in the imperial and kcal columns of rows 4,
        ' 10, 11 and 20.
        chaUnits(4, 2) = "Btu/h ft2 " & Convert.ToChar(176) & "F"
        chaUnits(4, 3) = "kcal/h m2 " & Convert.ToChar(176) & "C"

        chaUnits(5, 1) = "kW"
        chaUnits(5, 2) = "kBtu/h"
        chaUnits(5, 3) = "Mcal/h"

        chaUnits(G_UNITS_LENGTH, 1) = "mm"
        chaUnits(G_UNITS_LENGTH, 2) = "in"
        chaUnits(G_UNITS_LENGTH, 3) = "mm"

        chaUnits(7, 1) = "m2"
        chaUnits(7, 2) = "ft2"
        chaUnits(7, 3) = "m2"

        chaUnits(8, 1) = "kg/m3"
        chaUnits(8, 2) = "lb/ft3"
        chaUnits(8, 3) = "kg/m3"

        chaUnits(9, 1) = "cP"
        chaUnits(9, 2) = "cP"
        chaUnits(9, 3) = "cp"

        chaUnits(10, 1) = "kJ/kg K"
        chaUnits(10, 2) = "Btu/lb " & Convert.ToChar(176) & "F"
        chaUnits(10, 3) = "kcal/kg " & Convert.ToChar(176) & "C"

        chaUnits(11, 1) = "W/m K"
        chaUnits(11, 2) = "Btu/h ft " & Convert.ToChar(176) & "F"
        chaUnits(11, 3) = "kcal/h m " & Convert.ToChar(176) & "C"

        chaUnits(12, 1) = "kJ/kg"
        chaUnits(12, 2) = "Btu/lb"
        chaUnits(12, 3) = "kcal/kg"

        chaUnits(G_UNITS_MASS, 1) = "kg"
        chaUnits(G_UNITS_MASS, 2) = "lb"
        chaUnits(G_UNITS_MASS, 3) = "kg"

        chaUnits(14, 1) = "dyn/cm"
        chaUnits(14, 2) = "dyn/cm"
        chaUnits(14, 3) = "dyn/cm"

        chaUnits(15, 1) = "m/s"
        chaUnits(15, 2) = "ft/s"
        chaUnits(15, 3) = "m/s"

        chaUnits(16, 1) = "C"
        chaUnits(16, 2) = "F"
        chaUnits(16, 3) = "C"

        chaUnits(17, 1) = "kg/m s2"
        chaUnits(17, 2) = "lb/ft s2"
        chaUnits(17, 3) = "kg/m s2"

        chaUnits(18, 1) = "m"
        chaUnits(18, 2) = "ft"
        chaUnits(18, 3) = "m"

        chaUnits(19, 1) = "/m"
        chaUnits(19, 2) = "/in"
        chaUnits(19, 3) = "/m"

        chaUnits(20, 1) = "m2 K/W"
        chaUnits(20, 2) = "h ft2 " & Convert.ToChar(176) & "F/Btu"
        chaUnits(20, 3) = "h m2 " & Convert.ToChar(176) & "C/kcal"

        chaUnits(21, 1) = "Pa"
        chaUnits(21, 2) = "ins H2O"
        chaUnits(21, 3) = "mm H2O"

        chaUnits(G_UNITS_VOL, 1) = "m3"
        chaUnits(G_UNITS_VOL, 2) = "ft3"
        chaUnits(G_UNITS_VOL, 3) = "m3"

        chaUnits(G_UNITS_PABS, 1) = "bar (abs)"
        chaUnits(G_UNITS_PABS, 2) = "psia"
        chaUnits(G_UNITS_PABS, 3) = "kgf/cm2 (abs)"

        chaUnits(24, 1) = "bar/m"
        chaUnits(24, 2) = "psi/ft"
        chaUnits(24, 3) = "kgf/cm2/m"

        'Geometry
        chaUnits(25, 1) = "fins/m"
        chaUnits(25, 2) = "fins/in"
        chaUnits(25, 3) = "fins/m"

        chaUnits(26, 1) = "mm2/m width"
        chaUnits(26, 2) = "in2/ft width"
        chaUnits(26, 3) = "mm2/m width"

        chaUnits(27, 1) = "mm/m width"
        chaUnits(27, 2) = "in/ft width"
        chaUnits(27, 3) = "mm/m width"


        ' GetLength(0) is 28 because the array is declared with an upper bound of 27, so the loop
        ' covers rows 1 to 27 and skips the unused row 0. Every one of those cells has been
        ' assigned above, so no Nothing label reaches ReplaceUnitSpecialCode.
        For intUnits = 1 To chaUnits.GetLength(0) - 1

            For intSystem = 1 To chaUnits.GetLength(1) - 1
                'Replace special code value
                chaUnits(intUnits, intSystem) = SpecialCharacterHelper.ReplaceUnitSpecialCode(chaUnits(intUnits, intSystem), False)
            Next

        Next


        '=========================================================================
        'CONVERSION FACTORS
        '=========================================================================

        '=========================================================================
        '1 Mass Flow Rate
        '=========================================================================
        fpaCon(1, 1) = 3600.0F
        ' 7936.51 / 3600 is about 2.2046, the pounds in a kilogram, so both columns scale the same
        ' base flow.
        fpaCon(1, 2) = 7936.51F
        fpaCon(1, 3) = 3600.0F

        '=========================================================================
        '2 Temperature
        '=========================================================================
        fpaCon(2, 1) = 1.0F
        ' All three factors are 1.0 because Fahrenheit and Celsius differ by an offset as well as
        ' a scale; Convert_Temp applies the 32 and 273.15 offsets.
        fpaCon(2, 2) = 1.0F
        fpaCon(2, 3) = 1.0F

        '=========================================================================
        '3 Pressures
        '=========================================================================
        fpaCon(3, 1) = 0.00001F
        ' 0.0001450368 / 0.00001 gives 14.50368, the psi in a bar.
        fpaCon(3, 2) = 0.0001450368F
        fpaCon(3, 3) = 0.0000101971F

        '=========================================================================
        '4 Heat Transfer Coefficients
        '=========================================================================
        fpaCon(4, 1) = 1.0F
        fpaCon(4, 2) = 0.176106F
        fpaCon(4, 3) = 0.859845F

        '=========================================================================
        '5 Heat Transfer Rate
        '=========================================================================
        fpaCon(5, 1) = 0.001F
        fpaCon(5, 2) = 0.00341204F
        fpaCon(5, 3) = 0.000859845F

        '=========================================================================
        '6 Geometry
        '=========================================================================
        fpaCon(6, 1) = 1000.0F
        ' 1000 / 39.37008 is 25.4, the millimetres in an inch.
        fpaCon(6, 2) = 39.37008F
        fpaCon(6, 3) = 1000.0F

        '=========================================================================
        '7 Area
        '=========================================================================
        fpaCon(7, 1) = 1.0F
        fpaCon(7, 2) = 10.7639F
        fpaCon(7, 3) = 1.0F

        '=========================================================================
        '8 DENSITY
        '=========================================================================
        fpaCon(8, 1) = 1.0F
        fpaCon(8, 2) = 0.062428F
        fpaCon(8, 3) = 1.0F

        '=========================================================================
        '9 VISCOSITY
        '=========================================================================
        fpaCon(9, 1) = 1000.0F
        ' All three systems use the cP label here, so they share the same factor.
        fpaCon(9, 2) = 1000.0F
        fpaCon(9, 3) = 1000.0F

        '=========================================================================
        '10 Specific Heat
        '=========================================================================
        fpaCon(10, 1) = 0.001F
        fpaCon(10, 2) = 0.000238846F
        fpaCon(10, 3) = 0.000238846F

        '=========================================================================
        '11 Conductivity
        '=========================================================================
        fpaCon(11, 1) = 1.0F
        fpaCon(11, 2) = 0.577767F
        fpaCon(11, 3) = 0.859845F

        '=========================================================================
        '12 Enthalpy
        '=========================================================================
        fpaCon(12, 1) = 0.001F
        fpaCon(12, 2) = 0.0004299226F
        fpaCon(12, 3) = 0.000238846F

        '=========================================================================
        '13 Weight
        '=========================================================================
        fpaCon(13, 1) = 1.0F
        fpaCon(13, 2) = 2.20462F
        fpaCon(13, 3) = 1.0F

        '=========================================================================
        '14 Surface Tension
        '=========================================================================
        fpaCon(14, 1) = 1000.0F
        fpaCon(14, 2) = 1000.0F
        fpaCon(14, 3) = 1000.0F

        '=========================================================================
        '15 Velocity
        '=========================================================================
        fpaCon(15, 1) = 1.0F
        fpaCon(15, 2) = 3.28084F
        fpaCon(15, 3) = 1.0F

        '=========================================================================
        '16 TEMP DIFFERENCE
        '=========================================================================
        fpaCon(16, 1) = 1.0F
        ' A difference of 1 C equals 1.8 F, with no offset. This differs from row 2, which holds
        ' absolute temperatures.
        fpaCon(16, 2) = 1.8F
        fpaCon(16, 3) = 1.0F

        fpaCon(17, 1) = 1.0F
        fpaCon(17, 2) = 0.67199F
        fpaCon(17, 3) = 1.0F

        '=========================================================================
        '18 Length
        '=========================================================================
        fpaCon(18, 1) = 1.0F
        fpaCon(18, 2) = 3.2808F
        fpaCon(18, 3) = 1.0F

        fpaCon(19, 1) = 1.0F
        ' 0.0254 is the metres in an inch, matching the /in label against /m in column 1.
        fpaCon(19, 2) = 0.0254F
        fpaCon(19, 3) = 1.0F

        fpaCon(20, 1) = 1.0F
        fpaCon(20, 2) = 5.678398F
        fpaCon(20, 3) = 1.1630003F

        fpaCon(21, 1) = 1.0F
        fpaCon(21, 2) = 0.0040146294F
        fpaCon(21, 3) = 0.10197162F

        '=========================================================================
        '22 VOLUMIC FLOW RATE
        '=========================================================================
        fpaCon(22, 1) = 1.0F
        fpaCon(22, 2) = 35.3147F
        fpaCon(22, 3) = 1.0F

        '=========================================================================
        '23 PRESSURES
        '=========================================================================
        fpaCon(23, 1) = 0.00001F
        ' Row 23 holds the same factors as row 3; only its labels differ, adding "(abs)" and
        ' "psia".
        fpaCon(23, 2) = 0.0001450368F
        fpaCon(23, 3) = 0.0000101971F

        '=========================================================================
        '24 DELTA P
        '=========================================================================
        fpaCon(24, 1) = 0.00001F
        ' 0.000044208 / 0.00001 is 4.4208, which equals 14.5038 psi per bar divided by 3.2808 ft
        ' per m, as the psi/ft label needs.
        fpaCon(24, 2) = 0.000044208F
        fpaCon(24, 3) = 0.0000101971F

        '=========================================================================
        'GEOMETRY
        '=========================================================================
        fpaCon(25, 1) = 1.0F
        fpaCon(25, 2) = 0.0254F
        fpaCon(25, 3) = 1.0F

        fpaCon(26, 1) = 1000000.0F
        ' 1000000 / 472.4412 is about 2116.7, the mm2/m in 1 in2/ft (645.16 mm2 per in2 divided by
        ' 0.3048 m per ft).
        fpaCon(26, 2) = 472.4412F
        fpaCon(26, 3) = 1000000.0F

        fpaCon(27, 1) = 1000.0F
        ' 1000 / 12 matches 1 in/ft being 1/12 of a unit ratio, just as 1 mm/m is 1/1000 of one.
        fpaCon(27, 2) = 12.0F
        fpaCon(27, 3) = 1000.0F

    End Sub
	''' <summary>
	''' InUnits and OutUnits are unit-system numbers. A value of 2 (G_UNITS_TEMP, the F column)
	''' means Fahrenheit, and any other positive value means Celsius. A value of 0 or below means
	''' the temperature is handled as kelvin, because the 273.15 offset is skipped. For example, 212
	''' with InUnits 2 and OutUnits 1 becomes 100, then 373.15, then back to 100. The same 373.15
	''' with InUnits 0 and OutUnits 2 gives 212. The ByRef arguments are read but never assigned.
	''' </summary>
	Function Convert_Temp(ByRef InValue As Single, ByRef InUnits As Short, ByRef OutUnits As Short) As Single
		'Converts to C then to OutUnits
		Dim tempVal As Single
		tempVal = InValue

		If InUnits = G_UNITS_TEMP Then _
			tempVal = (tempVal - 32.0) / 1.8

		' This and the next step pass every conversion through kelvin. When both unit numbers are
		' positive, the two offsets cancel.
		If InUnits > 0 Then tempVal = tempVal + 273.15

		If OutUnits > 0 Then tempVal = tempVal - 273.15

		' This must come after the 273.15 subtraction, because the Fahrenheit formula expects
		' Celsius.
		If OutUnits = G_UNITS_TEMP Then _
			tempVal = tempVal * 1.8 + 32

		Convert_Temp = tempVal
	End Function
End Module
