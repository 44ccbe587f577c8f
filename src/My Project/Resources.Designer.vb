Namespace My.Resources

    ''' <summary>
    ''' The messages in Resources.resx, looked up in the current UI culture.
    ''' </summary>
    <HideModuleName()>
    Friend Module Resources

        Private resourceMan As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If resourceMan Is Nothing Then
                    resourceMan = New Global.System.Resources.ResourceManager("LorreVio.Resources", GetType(Resources).Assembly)
                End If
                Return resourceMan
            End Get
        End Property

        ''' <summary>A file name is needed to draw this drawing type.</summary>
        Friend ReadOnly Property str1068() As String
            Get
                Return ResourceManager.GetString("str1068")
            End Get
        End Property

        ''' <summary>No temporary folder has been set.</summary>
        Friend ReadOnly Property str2002() As String
            Get
                Return ResourceManager.GetString("str2002")
            End Get
        End Property

        ''' <summary>The temporary folder cannot be written to.</summary>
        Friend ReadOnly Property str2003() As String
            Get
                Return ResourceManager.GetString("str2003")
            End Get
        End Property

    End Module

End Namespace
