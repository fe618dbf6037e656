''' <summary>
''' The tool-wide objects that the commands use unqualified, kept by VALRETIATool, and the text
''' lookups of the language file.
''' </summary>
Partial Module ToolBase
    Friend ReadOnly Property SEApplication As SolidEdgeFramework_VALRETIA.Application
        Get
            Return VALRETIATool.SEApplication
        End Get
    End Property

    Friend ReadOnly Property MyOptions As MyProgramOptions
        Get
            Return VALRETIATool.MyOptions
        End Get
    End Property

    Friend ReadOnly Property MyNls As VALRETIA.Framework.Text.NLS
        Get
            Return VALRETIATool.MyNls
        End Get
    End Property

    Friend Function GetNLString(ByVal Key As String, ByRef RC As Integer, ByVal ParamArray SubData As String()) As String
        Return VALRETIATool.MyNls.GetNLString(Key, RC, SubData)
    End Function

    Friend Function GetNLInt(ByVal Key As String, ByRef RC As Integer) As Integer
        Return VALRETIATool.MyNls.GetNLInt(Key, RC)
    End Function
End Module
