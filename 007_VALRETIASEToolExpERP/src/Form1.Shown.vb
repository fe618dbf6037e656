Partial Class Form1
    ''' <summary>
    ''' Shown again after OK or Cancel hid it (Load runs only once): the form reads the active
    ''' document's name anew.
    ''' </summary>
    Private Sub Form1_VisibleChanged(ByVal sender As Object, ByVal e As EventArgs)
        If Me.Visible AndAlso Not _FormDataLoaded AndAlso MyTCommandInfo IsNot Nothing Then
            FillFormInfo()
            _FormDataLoaded = True
        End If
    End Sub
End Class
