Imports Teradata.Client.Provider

''' <summary>
''' The layout of rows pasted from Excel: the first line is the header, the last line is blank when the
''' text ends in a line break, and each column's type comes from its data cells as upload_recs reads them.
''' </summary>
Public Structure Spec
    Dim ncolumns As Integer
    Dim firstrowisheader As Boolean
    Dim lastrowisblank As Boolean
    Dim col() As ColumnSpec

    Sub New(lines As String())
        Dim header As String() = lines(0).Split(vbTab)
        ncolumns = header.Length
        firstrowisheader = True
        lastrowisblank = lines(lines.Length - 1) = ""
        ReDim col(ncolumns - 1)
        For i As Integer = 0 To ncolumns - 1
            col(i).name = header(i)
            Dim hasvalue As Boolean = False, allwhole As Boolean = True, allnumber As Boolean = True, alldate As Boolean = True
            For irow As Integer = 1 To lines.Length - If(lastrowisblank, 2, 1)
                ' A row with another number of cells is left to upload_recs, which reports it.
                Dim cells As String() = lines(irow).Split(vbTab)
                If cells.Length <> ncolumns Then Continue For
                Dim cell As String = cells(i)
                Dim whole As Long
                Dim number As Decimal
                If cell = "" Then Continue For
                hasvalue = True
                allwhole = allwhole AndAlso Long.TryParse(cell, whole)
                alldate = alldate AndAlso IsDate(cell)
                If cell.Contains("$") Then
                    col(i).ismoney = True
                    cell = DataLoader.removeDollarSign(cell)
                End If
                If Decimal.TryParse(cell, number) Then
                    col(i).decimal_m = Math.Max(col(i).decimal_m, Decimal.GetBits(number)(3) >> 16 And 255)
                Else
                    allnumber = False
                End If
            Next
            If Not hasvalue Then
                col(i).type = TdType.VarChar
            ElseIf allwhole Then
                col(i).type = TdType.BigInt
            ElseIf allnumber Then
                col(i).type = TdType.Decimal
            ElseIf alldate Then
                col(i).type = TdType.Date
            Else
                col(i).type = TdType.VarChar
            End If
        Next
    End Sub
End Structure

Public Structure ColumnSpec
    Dim name As String
    Dim type As TdType
    Dim ismoney As Boolean
    Dim decimal_m As Integer
End Structure
