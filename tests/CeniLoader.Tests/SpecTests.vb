Imports Teradata.Client.Provider

Public Class SpecTests

    <Fact>
    Public Sub LinesComeWithoutTheirBreaks()
        Dim lines = New DataLoader().get_input_cenis("a" & vbTab & "b" & vbCrLf & "c" & vbTab & "d" & vbCrLf)
        ' A text ending in a line break gives a trailing empty element, which Spec then treats as
        ' a blank last row.
        Assert.Equal({"a" & vbTab & "b", "c" & vbTab & "d", ""}, lines)
    End Sub

    <Fact>
    Public Sub HeaderGivesTheNamesAndTheTrailingBlankIsSeen()
        Dim pasted As New Spec({"id" & vbTab & "name", "1" & vbTab & "x", ""})
        Assert.Equal(2, pasted.ncolumns)
        Assert.Equal({"id", "name"}, pasted.col.Select(Function(c) c.name))
        Assert.True(pasted.firstrowisheader)
        Assert.True(pasted.lastrowisblank)
        ' Without the trailing blank, the last line "1" is counted as a data row.
        Assert.False(New Spec({"id", "1"}).lastrowisblank)
    End Sub

    <Fact>
    Public Sub EachColumnTakesTheTypeItsCellsHold()
        ' Blank cells are skipped: "mixed" holds 1, a date and x, which fit no single type, so it
        ' becomes VarChar, and the all-blank "empty" column is VarChar too.
        Dim pasted As New Spec({
            "whole" & vbTab & "money" & vbTab & "number" & vbTab & "day" & vbTab & "text" & vbTab & "mixed" & vbTab & "empty",
            "42" & vbTab & "$1,234.50" & vbTab & "2" & vbTab & "2024-01-05" & vbTab & "abc" & vbTab & "1" & vbTab & "",
            "" & vbTab & "$3" & vbTab & "0.125" & vbTab & "" & vbTab & "7" & vbTab & "2024-01-05" & vbTab & "",
            "-7" & vbTab & "" & vbTab & "1.5" & vbTab & "2024-02-29" & vbTab & "" & vbTab & "x" & vbTab & "",
            ""})
        Assert.Equal(New TdType() {TdType.BigInt, TdType.Decimal, TdType.Decimal, TdType.Date, TdType.VarChar, TdType.VarChar, TdType.VarChar},
                     pasted.col.Select(Function(c) c.type).ToArray())
        Assert.Equal({False, True, False, False, False, False, False}, pasted.col.Select(Function(c) c.ismoney).ToArray())
        ' "$1,234.50" has two decimals and "$3" none, so the larger, 2, is kept.
        Assert.Equal(2, pasted.col(1).decimal_m)
        ' 0.125 has three decimals, more than 2 or 1.5, so the column gets 3.
        Assert.Equal(3, pasted.col(2).decimal_m)
    End Sub
End Class
