Namespace My.Resources
    ''' <summary>
    ''' The project's resources: text files embedded under their resource names (see the .vbproj).
    ''' </summary>
    Friend Module Resources
        Private Function GetText(name As String) As String
            Using s = GetType(Resources).Assembly.GetManifestResourceStream(name),
                  r As New Global.System.IO.StreamReader(s, Global.System.Text.Encoding.UTF8)
                Return r.ReadToEnd()
            End Using
        End Function

        ''' <summary>ESRI ASCII grid of easting corrections (cm) in Predefined.ITRF coordinates.</summary>
        Friend ReadOnly Property dE_2km_V1_0 As String
            Get
                Return GetText("dE_2km_V1_0")
            End Get
        End Property

        ''' <summary>ESRI ASCII grid of northing corrections (cm) in Predefined.ITRF coordinates.</summary>
        Friend ReadOnly Property dN_2km_V1_0 As String
            Get
                Return GetText("dN_2km_V1_0")
            End Get
        End Property

        ''' <summary>JSON array of map sheets (FillaXartou).</summary>
        Friend ReadOnly Property filla_xartou_json As String
            Get
                Return GetText("filla_xartou_json")
            End Get
        End Property
    End Module
End Namespace
