' Keeps an ordered, growable list of datum objects, one per value and description pair, and
' exposes it to COM through a ProgId. Callers either build an entry from two strings with Add or
' pass a ready-made one to AddDatum. They then read entries back by zero-based position or Count,
' or with For Each through the list's own enumerator.
Imports System.Collections.Generic
<System.Runtime.InteropServices.ProgId("TLGeoTableData_NET.TLGeoTableData")> _
Public Class TLGeoTableData
    Implements System.Collections.IEnumerable

    Private m_colData As List(Of TLGeoTableDatum)
    ''' <summary>
    ''' Copies both strings into a new datum whose unit-conversion flag starts False; the result is
    ''' never set, so the caller gets 0.
    ''' </summary>
    Public Function Add(ByRef Value As String, ByRef Description As String) As Integer
        Dim oDatum As TLGeoTableDatum
        oDatum = New TLGeoTableDatum
        With oDatum
            .DatumValue = Value
            .Description = Description
        End With
        m_colData.Add(oDatum)

        oDatum = Nothing
    End Function
    Public Function AddDatum(ByRef datum As TLGeoTableDatum) As TLGeoTableDatum
        m_colData.Add(datum)

        Return datum
    End Function
    Public Function Clear() As Integer
        m_colData.Clear()
    End Function
    ''' <summary>
    ''' Index goes straight to the list, so a negative or too-large position throws rather than
    ''' returning Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Index As Short) As TLGeoTableDatum
        Get
            Item = m_colData(Index)
        End Get
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Count = m_colData.Count
        End Get
    End Property
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        GetEnumerator = m_colData.GetEnumerator
    End Function
    Private Sub Class_Initialize()

        m_colData = New List(Of TLGeoTableDatum)
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize()
    End Sub
#Region " Class_Terminate "

    Private Sub Class_Terminate()
        Me.Clear()
        m_colData = Nothing
    End Sub


#End Region
End Class
