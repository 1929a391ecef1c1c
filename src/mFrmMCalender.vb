''' <summary>
''' A date picker form that returns its result through public fields: the caller reads mblnOutFlag
''' and, when it is True, mdtmOutDate after the form closes. Arrow and page keys move the calendar's
''' SelectionEnd by a day, a week or a month. Enter or a date click confirms that date and closes
''' the form, while Escape, F3 or Cancel close it with the flag False.
''' </summary>
Public Class mFrmMCalender

    Public mstrInType As String
    ''' <summary>
    ''' Set True only by Enter or DateSelected, and set False by Escape, F3 and Cancel; any other
    ''' way of closing leaves it unchanged.
    ''' </summary>
    Public mblnOutFlag As Boolean
    ''' <summary>
    ''' Written only together with mblnOutFlag = True, so it is meaningful only when that flag is
    ''' True.
    ''' </summary>
    Public mdtmOutDate As Date



    ''********************************************************************************
    ''*  処理概要/memo   :フォームがクローズされた時の処理
    ''*  作成日          :2005/05/xx
    ''*  変更履歴        :
    ''********************************************************************************
    Private Sub mFrmMCalender_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed

    End Sub

    ''********************************************************************************
    ''*  処理概要     : フォームのロード時処理
    ''*  作成日        :2007/06
    ''********************************************************************************
    Private Sub mFrmMCalender_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


    End Sub

    ''' <summary>
    ''' Left and Right step one day, Up and Down one week, PageUp and PageDown one month, all from
    ''' SelectionEnd.
    ''' </summary>
    Private Sub mFrmMCalender_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown

        ' Setting SelectionEnd before the calendar's MinDate throws, so every backward move is
        ' clamped to it. From 1900/01/03, Up would give 1899/12/27, so it stops at 1900/01/01 instead.
        Dim dtmWork_Date As Date = mclMCalender1.MinDate


        Select Case e.KeyCode
            Case Keys.Escape

                mblnOutFlag = False
                Me.Close()
            Case Keys.F3

                mblnOutFlag = False
                Me.Close()

            Case Keys.Up

                '1900/01/01より前はセットしない
                If DateAdd("d", -7, mclMCalender1.SelectionEnd) < dtmWork_Date Then
                    mclMCalender1.SelectionEnd = dtmWork_Date
                Else
                    mclMCalender1.SelectionEnd = DateAdd("d", -7, mclMCalender1.SelectionEnd)
                End If

            Case Keys.Down

                mclMCalender1.SelectionEnd = DateAdd("d", 7, mclMCalender1.SelectionEnd)

            Case Keys.PageUp
                '1900/01/01より前はセットしない
                If DateAdd("m", -1, mclMCalender1.SelectionEnd) < dtmWork_Date Then
                    mclMCalender1.SelectionEnd = dtmWork_Date
                Else
                    mclMCalender1.SelectionEnd = DateAdd("m", -1, mclMCalender1.SelectionEnd)
                End If

            Case Keys.PageDown

                mclMCalender1.SelectionEnd = DateAdd("m", 1, mclMCalender1.SelectionEnd)

            Case Keys.Right

                mclMCalender1.SelectionEnd = DateAdd("d", 1, mclMCalender1.SelectionEnd)

            Case Keys.Left
                '1900/01/01より前はセットしない
                If DateAdd("d", -1, mclMCalender1.SelectionEnd) < dtmWork_Date Then
                    mclMCalender1.SelectionEnd = dtmWork_Date
                Else
                    mclMCalender1.SelectionEnd = DateAdd("d", -1, mclMCalender1.SelectionEnd)
                End If

            Case Keys.Enter
                mblnOutFlag = True
                ' SelectionEnd is the last day of the selection, so when a range is selected its
                ' end date is returned.
                mdtmOutDate = mclMCalender1.SelectionEnd
                Me.Close()



        End Select

        ' Set for every key, including keys that match no case.
        e.Handled = True

    End Sub


    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        mblnOutFlag = False
        Me.Close()

    End Sub

    ''' <summary>
    ''' Confirms the clicked date the same way Enter does, taking SelectionEnd.
    ''' </summary>
    Private Sub mclMCalender_DateSelected(ByVal sender As Object, ByVal e As System.Windows.Forms.DateRangeEventArgs) Handles mclMCalender1.DateSelected

        mblnOutFlag = True
        mdtmOutDate = mclMCalender1.SelectionEnd
        Me.Close()

    End Sub

    Private Sub mFrmMCalender_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        ' Gives the calendar focus once the form is visible.
        mclMCalender1.Focus()

    End Sub
End Class
