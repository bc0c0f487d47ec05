' Checks that a text lookup follows the chosen language index and that the settings page's table
' layout keeps each group's rows between its header button and its end line.
Imports System.Windows.Forms
Imports VelviLin

''' <summary>
''' The texts the program looks up and the layout its settings page works on.
''' </summary>
Public Class ResourceTests

    <Fact>
    Public Sub LangStringGivesTheTextOfAKey()
        ResetProgramState()
        Try
            ChangeLanguage(1)
            Assert.Equal("Normal", LangString("CbExcelDesignType0"))
            Assert.Equal("User def.", LangString("CbExcelDesignType1", True))
            ' A key with no text gives Nothing rather than an empty string.
            Assert.Null(LangString("NoSuchKey"))
        Finally
            ' Finally puts index 0 back even when an assert fails, so later tests start from it.
            ChangeLanguage(0)
        End Try
    End Sub

    <Fact>
    Public Sub SettingsPageRowsHoldEachGroupBetweenItsButtonAndItsEndLine()
        ResetProgramState()
        Using form As New FormFirst()
            Dim tlp = form.TlpSettings
            ' RowHeight in the page tests indexes RowStyles by a control's row, so every row must
            ' have its own style.
            Assert.Equal(tlp.RowStyles.Count, tlp.RowCount)
            For Each group In {(form.BtGeneral, form.LineEndGeneral), (form.BtQdas, form.LineEndQdas), (form.BtPcd, form.LineEndPcd),
                               (form.BtAdvanced, form.LineEndAdvanced), (form.BtAscii, form.LineEndAsci), (form.BtExcel, form.LineEndExcel)}
                ' The button's row must lie above its end line's row, because collapsing hides the
                ' rows between them.
                Assert.True(tlp.GetRow(group.Item1) < tlp.GetRow(group.Item2), group.Item1.Name)
            Next
        End Using
    End Sub
End Class
