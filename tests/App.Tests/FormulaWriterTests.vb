Public Class FormulaWriterTests
    <Fact>
    Public Sub MainWindowHoldsThreeEditorsAndMenuBar()
        Run(Sub()
                Dim form As New FormFormulaWriter()
                Assert.NotNull(FieldOf(Of RichTextEditor)(form, "Text_Input"))
                Assert.NotNull(FieldOf(Of RichTextEditor)(form, "Text_Output"))
                Assert.NotNull(FieldOf(Of RichTextEditor)(form, "Text_Result"))
                Assert.Equal(9, form.Menu.Items.Count)
                Assert.Contains(form.Menu.Items, Function(item) TypeOf item Is ActionMenu)
            End Sub)
    End Sub
End Class
