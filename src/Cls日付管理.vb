Option Explicit On

''' <summary>
''' 日付管理: the week and the closing month that hold a date.
''' </summary>
Public Class Cls日付管理
    ''' <summary>
    ''' First day of the week, in VB Weekday numbering (1 = Sunday).
    ''' </summary>
    Public mint週開始 As Integer
    Public mint期首 As Integer
    ''' <summary>
    ''' Closing day; 0 or a day past the month's end closes at the month end.
    ''' </summary>
    Public mint締日 As Integer
    Public mintStartDate As Integer
    Public mintEndDate As Integer
    Public mintStart週日付 As Integer
    Public mintEnd週日付 As Integer
    Public mintStart月日付 As Integer
    Public mintEnd月日付 As Integer

    ''' <summary>
    ''' mintStart週日付 is the first day of the week holding mintStartDate, mintEnd週日付 is
    ''' mintEndDate.
    ''' </summary>
    Public Function Fnc日付範囲取得() As Boolean
        Dim dteStart As Date = fncDate(mintStartDate)

        dteStart = dteStart.AddDays(-((Weekday(dteStart) - mint週開始 + 7) Mod 7))
        mintStart週日付 = CInt(Format(dteStart, "yyyyMMdd"))
        mintEnd週日付 = mintEndDate
        Return True
    End Function

    ''' <summary>
    ''' mintStart月日付 is the day after the closing day before mintStartDate, mintEnd月日付 is
    ''' mintEndDate.
    ''' </summary>
    Public Function Fnc年月範囲取得() As Boolean
        Dim dteStart As Date = fncDate(mintStartDate)
        Dim dte締日 As Date = fnc締日(dteStart.Year, dteStart.Month)

        If dteStart <= dte締日 Then
            dte締日 = fnc締日(dteStart.AddMonths(-1).Year, dteStart.AddMonths(-1).Month)
        End If
        mintStart月日付 = CInt(Format(dte締日.AddDays(1), "yyyyMMdd"))
        mintEnd月日付 = mintEndDate
        Return True
    End Function

    Private Function fnc締日(ByVal intYear As Integer, ByVal intMonth As Integer) As Date
        Dim intDays As Integer = Date.DaysInMonth(intYear, intMonth)

        If mint締日 <= 0 Or mint締日 > intDays Then
            Return New Date(intYear, intMonth, intDays)
        End If
        Return New Date(intYear, intMonth, mint締日)
    End Function

    Private Function fncDate(ByVal intYMD As Integer) As Date
        Return New Date(intYMD \ 10000, (intYMD \ 100) Mod 100, intYMD Mod 100)
    End Function
End Class
