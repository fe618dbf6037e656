' Shared helpers for status text, the language folder path and COM reference release.
Imports System.IO

Partial Module ToolBase

    Friend Sub SetStatusBar(ByRef SEAppl As SolidEdgeFramework_VALRETIA.Application, ByVal text As String)
        Try

            SEAppl.StatusBar = text

        Catch ex As Exception

        End Try
    End Sub

#Region "Language and UI Resource Path"

    ''' <summary>
    ''' Appends Languages to the start folder, or to its parent when the folder is named Tools in
    ''' any case; e.g. Base\Tools gives Base\Languages, Base\Bin gives Base\Bin\Languages.
    ''' </summary>
    Friend Function GetLanguageSource(ByVal Startpath As String) As String
        GetLanguageSource = ""
        Dim sPath As String
        Dim idir As DirectoryInfo = New DirectoryInfo(Startpath)

        If idir.Name.ToLower = "tools" Then
            'Version-reference is outside the installationdirectory
            sPath = idir.Parent.FullName
        Else
            sPath = idir.FullName
        End If
        sPath = String.Concat(sPath, "\Languages")

        GetLanguageSource = sPath

        idir = Nothing
    End Function
#End Region

    ''' <summary>
    ''' Nothing and non-COM objects are ignored. The parameter is ByVal, so the assignment below
    ''' leaves the caller's variable set; callers clear their own fields.
    ''' </summary>
    Friend Sub ReleaseCOM(ByVal this As Object)
        If Not this Is Nothing AndAlso System.Runtime.InteropServices.Marshal.IsComObject(this) Then
            System.Runtime.InteropServices.Marshal.ReleaseComObject(this)
            this = Nothing
        End If
    End Sub

End Module
