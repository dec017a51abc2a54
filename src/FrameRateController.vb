' Measures the achieved frame rate and paces a loop to a requested one, using
' Environment.TickCount readings compared through Elapsed. FrameRate_initialize opens a counting
' window, and FrameRate_Counter, called once per frame, stores the frame count as Rate once more
' than 999 ms have passed. Wait_Initialize sets the target period. Wait, called once per frame
' after it, pauses until that period has passed since the previous Wait and corrects the next
' period by the error. Status and Status_etc return copies of both states.
Imports System.Windows.Forms
Imports System.Threading
''' <summary>
''' フレームレート調整クラス
''' </summary>
''' <remarks></remarks>
Public Class FrameRateController

#Region "プライベート構造体"

    '---------------------
    'フレームレート計測用
    '---------------------
    Private Structure FrameRateData
        Dim Rate As Integer         'フレームレート監視用変数
        Dim BaseTime As Integer     '１秒を計測する時にWindowsが起動してから何ミリ秒たっているかを記録
        Dim Counter As Integer      'フレーム数をカウントする変数
    End Structure
    Private pFpsStatus As FrameRateData

    'フレームレート制御用
    Private Structure WaitData
        Dim Wait As Integer        '待ち時間
        Dim BaseTime As Integer    '基準時間
        Dim ClaimTime As Integer   '要求時間
        Dim QualityTime As Integer '実際にかかった時間
        Dim Difference As Integer  '要求時間との差
    End Structure
    Private pWaitStatus As WaitData

#End Region

#Region "メソッド"

    '--------------------
    'フレームレート更新
    '--------------------
    Public Sub FrameRate_initialize()
        pFpsStatus.Counter = 0

        'Windows起動時から現在までの経過時間（ミリ秒）をいれる。
        pFpsStatus.BaseTime = Environment.TickCount
    End Sub
    Public Sub FrameRate_Counter()
        Dim tNow As Integer

        tNow = Environment.TickCount 'tNowにWindows起動時から現在までの経過時間（ミリ秒）をいれる。
        pFpsStatus.Counter += 1

        ' Rate stays 0 until the first window of more than 999 ms has closed.
        If Elapsed(tNow, pFpsStatus.BaseTime) > 999 Then
            ' The count includes the frame that crossed the threshold, and the next window starts
            ' from this same reading.
            pFpsStatus.Rate = pFpsStatus.Counter
            pFpsStatus.Counter = 0
            pFpsStatus.BaseTime = tNow
        End If
    End Sub

    '------------------
    'フレームレート調整
    '------------------
    Public Sub Wait_Initialize(ByVal ClaimFps As Integer)
        ' Integer division truncates: 60 fps gives 16 ms, about 62.5 frames per second. A ClaimFps
        ' of zero throws DivideByZeroException.
        pWaitStatus.Wait = 1000 \ ClaimFps
        pWaitStatus.ClaimTime = pWaitStatus.Wait
        pWaitStatus.BaseTime = Environment.TickCount
    End Sub
    Public Sub Wait()
        Dim tNow As Integer
        Dim tDiff As Integer = 0

        'tNowにWindows起動時から現在までの経過時間をいれる。
        tNow = Environment.TickCount

        '差を計算
        tDiff = Elapsed(tNow, pWaitStatus.BaseTime)

        Do While tDiff < pWaitStatus.Wait
            'tNowにWindows起動時から現在までの経過時間をいれる。
            tNow = Environment.TickCount
            '差を計算
            tDiff = Elapsed(tNow, pWaitStatus.BaseTime)

            ' With more than 9 ms left it sleeps 10 ms; otherwise it only pumps messages and
            ' spins. With Wait 16, a tDiff of 3 sleeps and a tDiff of 13 spins.
            If pWaitStatus.Wait - tDiff > 9 Then
                '残り９ミリ秒超なら１０ミリ秒待つ
                Pause(10)
            Else
                Pause(0)
            End If
        Loop

        ' tNow holds the reading from before the loop's last pause, and BaseTime takes that same
        ' reading, so the last pause counts toward the next frame.
        pWaitStatus.QualityTime = Elapsed(tNow, pWaitStatus.BaseTime)

        '要求時間と比べ良い調整を図る
        pWaitStatus.Difference = pWaitStatus.ClaimTime - pWaitStatus.QualityTime
        ' The error accumulates into Wait: ClaimTime 16 and an 18 ms frame give Difference -2 and
        ' a next wait of 14.
        pWaitStatus.Wait += pWaitStatus.Difference
        If pWaitStatus.Wait < 1 Then pWaitStatus.Wait = 1

        pWaitStatus.BaseTime = tNow
    End Sub

    '---------------------------------
    'Windowsに動作を返し、一定時間待つ
    '---------------------------------
    Public Shared Sub Pause(Optional ByVal Time As Integer = 10)
        ' DoEvents lets the form handle its queued messages during the wait; a Time of 0 skips
        ' Sleep.
        Application.DoEvents()
        If Time > 0 Then System.Threading.Thread.Sleep(Time)
    End Sub

    ''' <summary>
    ''' Milliseconds from BaseTime to tNow, taken in 32 bits so the difference stays right when the
    ''' tick count wraps after about 24.9 days.
    ''' </summary>
    Private Shared Function Elapsed(ByVal tNow As Integer, ByVal BaseTime As Integer) As Integer
        Return CInt((CLng(tNow) - BaseTime) And UInteger.MaxValue)
    End Function

#End Region

#Region "プロパティ"

    'フレームレート・計測時間の差
    Structure StatusOutPut
        Public FrameRate As Integer
        Public QualityTime As Integer
    End Structure
    ReadOnly Property Status() As StatusOutPut
        Get
            Status.FrameRate = pFpsStatus.Rate
            Status.QualityTime = pWaitStatus.QualityTime
        End Get
    End Property
    'フレームレート情報
    Structure StatusOutPut_etc
        Public Wait As Integer        '待ち時間
        Public BaseTime As Integer    '基準時間
        Public ClaimTime As Integer   '要求時間
        Public Difference As Integer  '要求時間との差
    End Structure
    ReadOnly Property Status_etc() As StatusOutPut_etc
        Get
            Status_etc.Wait = pWaitStatus.Wait
            Status_etc.BaseTime = pWaitStatus.BaseTime
            Status_etc.ClaimTime = pWaitStatus.ClaimTime
            Status_etc.Difference = pWaitStatus.Difference
        End Get
    End Property

#End Region

End Class
