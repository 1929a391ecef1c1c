Imports Xunit
Imports HS0910

''' <summary>
''' The date picker's own key handling (KeyDown with KeyPreview).
''' </summary>
Public Class TestCalender

    ''' <summary>
    ''' The subclass exists only to reach the protected OnKeyDown, so keys arrive at the form as
    ''' they do with KeyPreview.
    ''' </summary>
    Private Class Calender
        Inherits mFrmMCalender

        Public Sub subKey(ByVal key As Keys)
            OnKeyDown(New KeyEventArgs(key))
        End Sub
    End Class

    <Fact>
    Public Sub キー操作_1900年より前に戻らず_Enterで日付を返す()
        Dim frm As New Calender
        frm.mclMCalender1.SetDate(#1/3/1900#)
        ' Up from 1900/1/3 stops at 1900/1/1. Down, Right and PageDown then move one week, one day
        ' and one month: 1/8, 1/9, 2/9.
        frm.subKey(Keys.Up)
        Assert.Equal(#1/1/1900#, frm.mclMCalender1.SelectionEnd)
        frm.subKey(Keys.Down)
        frm.subKey(Keys.Right)
        frm.subKey(Keys.PageDown)
        Assert.Equal(#2/9/1900#, frm.mclMCalender1.SelectionEnd)
        frm.subKey(Keys.Enter)
        Assert.True(frm.mblnOutFlag)
        Assert.Equal(#2/9/1900#, frm.mdtmOutDate)
    End Sub

    <Theory>
    <InlineData(Keys.Escape)>
    <InlineData(Keys.F3)>
    Public Sub EscとF3_日付を返さない(ByVal key As Keys)
        ' The flag starts True, which shows that Escape and F3 actively clear it.
        Dim frm As New Calender With {.mblnOutFlag = True}
        frm.subKey(key)
        Assert.False(frm.mblnOutFlag)
    End Sub

End Class
