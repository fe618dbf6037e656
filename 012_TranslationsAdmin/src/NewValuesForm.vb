''' <summary>
''' Collects one or two text values from the user and checks the first against the translations held
''' in TransEdit, using the check chosen by ValidateMethod, which starts as NoValidate. The caller
''' must set TransEdit, and CurrentCategory for key checks, before the first box is validated. OK
''' hides the form and returns DialogResult OK.
''' </summary>
Public Class NewValuesForm

    Public Enum ValidateType As Integer
        NoValidate = 0
        ValidateCategory = 1
        ValidateLanguage = 2
        ValidateKey = 3
    End Enum

    Public Sub New()
        ValidateMethod = ValidateType.NoValidate

        InitializeComponent()
    End Sub

    Public Property ValidateMethod As ValidateType

    Public Property TransEdit As LangTranslationsEdit

    Public Property CurrentCategory As String

    Private Sub NewValuesForm_Load_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub BtnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnOK.Click
        Me.Visible = False
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    'Validate the first value depending on the selected validation method
    Private Sub TBoxValue1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TBoxValue1.Validating
        Dim errMsg As String = ""

        ' An empty first value clears any error and is accepted, whatever the validation method.
        If TBoxValue1.Text.Length = 0 Then
            ErrorProvider1.SetError(TBoxValue1, "")
            Exit Sub
        End If

        Dim valid As Boolean
        Select Case ValidateMethod
            Case ValidateType.ValidateLanguage
                valid = TransEdit.ValidLanguage(TBoxValue1.Text, TBoxValue2.Text, errMsg)
            Case ValidateType.ValidateCategory
                valid = TransEdit.ValidCategory(TBoxValue1.Text, errMsg)
            Case ValidateType.ValidateKey
                ' An unchanged text is accepted without calling ValidKey.
                valid = Not TBoxValue1.Modified OrElse TransEdit.ValidKey(TBoxValue1.Text, CurrentCategory, errMsg)
            Case Else
                valid = True
        End Select

        If Not valid Then
            ' Cancelling keeps focus in the box, and selecting its text lets the user retype it at
            ' once.
            e.Cancel = True
            TBoxValue1.Select(0, TBoxValue1.Text.Length)
            ErrorProvider1.SetError(TBoxValue1, errMsg)
        End If
    End Sub

    ''' <summary>
    ''' This runs only after validation passed, so it clears an earlier error.
    ''' </summary>
    Private Sub NewValuesForm_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TBoxValue1.Validated
        ErrorProvider1.SetError(TBoxValue1, "")
    End Sub

End Class
