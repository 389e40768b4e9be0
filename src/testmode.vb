''' <summary>
''' Declares an empty class and CtabRange, which records one grid cell's text and the row and column
''' bounds of the range at that cell.
''' </summary>
Public Class testmode
End Class
Public Class CtabRange
    Public devname As String = String.Empty
    Public fr As Integer = 0
    Public lr As Integer = 0
    Public fc As Integer = 0
    Public lc As Integer = 0
    Public Sub New(grd As FlexCell.Grid, tabr As Integer, tabc As Integer)
        ' A position outside the grid leaves every field at its empty or zero default.
        If grd.Rows > tabr AndAlso grd.Cols > tabc Then
            With grd.Range(tabr, tabc, tabr, tabc)
                devname = grd.Cell(.FirstRow, .FirstCol).Text

                Me.fc = .FirstCol
                Me.lc = .LastCol

                fr = .FirstRow
                lr = .LastRow
            End With
        End If
    End Sub
End Class
