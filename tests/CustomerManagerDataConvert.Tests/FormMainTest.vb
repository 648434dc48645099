''' <summary>
''' Creates FormMain and checks its converter title, that its direct controls include two text
''' boxes, and that it has exactly one button, labelled for conversion.
''' </summary>
Public Class FormMainTest

    <Fact>
    Public Sub FormMainHasTheTwoDataBaseFieldsAndTheConvertButton()
        Using form As New FormMain
            Assert.Equal("コンバーター", form.Text)
            Assert.Equal(2, form.Controls.OfType(Of TextBox)().Count())
            Assert.Equal("変換", form.Controls.OfType(Of Button)().Single().Text)
        End Using
    End Sub

End Class
