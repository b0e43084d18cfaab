' Stand-in for Excel, a host program that can't run here (no COM). It holds only what
' frmCSVExcel uses: the values written into the active sheet, which it prints to standard
' output when Visible is set to True, one line a row, its cells joined by tabs.
Public Enum XlCalculation
    xlCalculationAutomatic = -4105
    xlCalculationManual = -4135
End Enum

Public Class Application
    Public Property DisplayAlerts As Boolean = True
    Public Property EnableEvents As Boolean = True
    Public Property ScreenUpdating As Boolean = True
    Public Property Calculation As XlCalculation = XlCalculation.xlCalculationAutomatic
    Public ReadOnly Property Workbooks As New Workbooks(Me)
    Public Property ActiveWorkbook As Workbook
    Public Property Selection As Object

    Public WriteOnly Property Visible As Boolean
        Set(value As Boolean)
            If value AndAlso ActiveWorkbook IsNot Nothing Then ActiveWorkbook.ActiveSheet.Print()
        End Set
    End Property
End Class

Public Class Workbooks
    Private ReadOnly mApp As Application

    Friend Sub New(app As Application)
        mApp = app
    End Sub

    Public Function Add() As Workbook
        mApp.ActiveWorkbook = New Workbook(mApp)
        Return mApp.ActiveWorkbook
    End Function
End Class

Public Class Workbook
    Public ReadOnly Property ActiveSheet As Worksheet

    Friend Sub New(app As Application)
        ActiveSheet = New Worksheet(app)
    End Sub
End Class

Public Class Worksheet
    Friend ReadOnly App As Application
    ' Values written, by row, then by column; both count from 1.
    Friend ReadOnly Values As New SortedDictionary(Of Integer, SortedDictionary(Of Integer, Object))

    Friend Sub New(app As Application)
        Me.App = app
    End Sub

    Public ReadOnly Property Cells As Range
        Get
            Return New Range(Me, 1, 1, 16384)
        End Get
    End Property

    ' Cell1 is an address such as "A1" or a one-cell Range; Cell2 the other corner.
    Public ReadOnly Property Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
        Get
            Dim first As Range = If(TypeOf Cell1 Is Range, Cell1, ParseAddress(Cell1))
            Dim last As Range = If(Cell2 Is Nothing, first, If(TypeOf Cell2 Is Range, Cell2, ParseAddress(Cell2)))
            Return New Range(Me, first.Row, first.Column, last.Column)
        End Get
    End Property

    Private Function ParseAddress(strAddress As String) As Range
        Dim intCol As Integer = 0
        Dim i As Integer = 0
        Do While i < strAddress.Length AndAlso Char.IsLetter(strAddress(i))
            intCol = intCol * 26 + Asc(Char.ToUpper(strAddress(i))) - Asc("A") + 1
            i += 1
        Loop
        Dim intRow As Integer = CInt(strAddress.Substring(i))
        Return New Range(Me, intRow, intCol, intCol)
    End Function

    Friend Sub Print()
        For intRow As Integer = 1 To If(Values.Count = 0, 0, Values.Keys.Max())
            Dim cells As New List(Of String)
            If Values.ContainsKey(intRow) Then
                For intCol As Integer = 1 To Values(intRow).Keys.Max()
                    cells.Add(If(Values(intRow).ContainsKey(intCol), CStr(Values(intRow)(intCol)), ""))
                Next
            End If
            Console.WriteLine(String.Join(vbTab, cells))
        Next
        Console.Out.Flush()
    End Sub
End Class

Public Class Range
    Friend ReadOnly Sheet As Worksheet
    Friend ReadOnly Row, Column, LastColumn As Integer
    Public Property NumberFormatLocal As Object

    Friend Sub New(sheet As Worksheet, row As Integer, column As Integer, lastColumn As Integer)
        Me.Sheet = sheet
        Me.Row = row
        Me.Column = column
        Me.LastColumn = lastColumn
    End Sub

    ' The cell at row and column, counted from this range's first cell.
    Default Public ReadOnly Property Item(RowIndex As Object, ColumnIndex As Object) As Range
        Get
            Dim intRow As Integer = Row + CInt(RowIndex) - 1
            Dim intCol As Integer = Column + CInt(ColumnIndex) - 1
            Return New Range(Sheet, intRow, intCol, intCol)
        End Get
    End Property

    Public Sub [Select]()
        Sheet.App.Selection = Me
    End Sub

    ' An array is written along the first row, one element a cell; any other value goes into
    ' the first cell.
    Public WriteOnly Property Value As Object
        Set(value As Object)
            If Not Sheet.Values.ContainsKey(Row) Then Sheet.Values(Row) = New SortedDictionary(Of Integer, Object)
            If TypeOf value Is Array Then
                Dim i As Integer = 0
                For Each element As Object In DirectCast(value, Array)
                    If Column + i > LastColumn Then Exit For
                    Sheet.Values(Row)(Column + i) = element
                    i += 1
                Next
            Else
                Sheet.Values(Row)(Column) = value
            End If
        End Set
    End Property
End Class
