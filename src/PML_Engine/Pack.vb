' Pairs an uppercased name with a macro string and a Note, plus a DirectMask that decides which
' edits are reported through Changed. Macro edits are reported when the MaskOnMacro bits are set.
' Text edits are reported when the MaskOnText bits are set, whether the Note is replaced or one of
' its pages is rewritten. MacroText reports once if either mask is set, while setting Skip or
' Direct raises nothing.
Namespace PML_Engine
    Public Class Pack
        Public Event Changed(ByVal sender As Object, ByVal e As EventArgs)

        Private Shadows _Name As String                 '"@"除く名前
        Private _Macro As String                        'マクロを格納
        ''' <summary>
        ''' Because the field is WithEvents, assigning a new Note moves the Changed handler from the
        ''' old Note to the new one.
        ''' </summary>
        Private WithEvents _Text As PML_Engine.Note     '%%の内容を格納
        Private _Direct As DirectMask                   '書き換え時に対応
        Private _Skip As Boolean                        'スキップ判定

        Public Sub New(ByVal Name As String, ByVal Macro As String, ByVal Text As PML_Engine.Note, _
                       ByVal DirectMode As DirectMask, ByVal Skip As Boolean)
            '大文字変換
            Me._Name = Name.ToUpper
            Me._Macro = Macro
            Me._Text = Text
            Me._Direct = DirectMode
            Me._Skip = Skip
        End Sub

        Public Sub New(ByVal Name As String, _
                       ByVal Macro As String, ByVal Text As Note)
            Me._Name = Name.ToUpper
            Me._Macro = Macro
            Me._Text = Text
            ' This overload defaults to DirectMask.MaskOff and Skip False.
            Me._Direct = DirectMask.MaskOff
            Me._Skip = False
        End Sub

        Public ReadOnly Property Name() As String
            Get
                Return Me._Name
            End Get
        End Property

        Public Property Macro() As String
            Get
                Return Me._Macro
            End Get
            Set(ByVal Value As String)
                Me._Macro = Value
                ' The And test checks only the MaskOnMacro bits, so other bits set in Direct don't
                ' affect it.
                If (Me._Direct And DirectMask.MaskOnMacro) = DirectMask.MaskOnMacro Then
                    RaiseEvent Changed(Me, New System.EventArgs)
                End If
            End Set
        End Property

        Public Property Text() As Note
            Get
                Return Me._Text
            End Get
            Set(ByVal Value As Note)
                Me._Text = Value
                If (Me._Direct And DirectMask.MaskOnText) = DirectMask.MaskOnText Then
                    RaiseEvent Changed(Me, New System.EventArgs)
                End If
            End Set
        End Property

        Public Sub MacroText(ByVal Macro As String, ByVal Text As Note)
            Me._Macro = Macro
            Me._Text = Text

            ' Both fields are assigned before the check, so a combined edit raises Changed at most
            ' once.
            If (Me._Direct And DirectMask.MaskOnMacro) = DirectMask.MaskOnMacro OrElse _
               (Me._Direct And DirectMask.MaskOnText) = DirectMask.MaskOnText Then
                RaiseEvent Changed(Me, New System.EventArgs)
            End If
        End Sub

        Public ReadOnly Property GetTextPageCount() As Integer
            Get
                ' Reads the Note's page count, so Text must be set first.
                Return Me._Text.Count
            End Get
        End Property

        Public Property Direct() As DirectMask
            Get
                Return Me._Direct
            End Get
            Set(ByVal Value As DirectMask)
                ' A new mask applies only to later edits; setting it raises nothing.
                Me._Direct = Value
            End Set
        End Property

        Public Property Skip() As Boolean
            Get
                Return Me._Skip
            End Get
            Set(ByVal Value As Boolean)
                Me._Skip = Value
            End Set
        End Property

#Region "イベント"
        '汎用なイベント定義

        ''' <summary>
        ''' Noteからのイベントを解釈
        ''' </summary>
        ''' <param name="sender">イベント発生源オブジェクト</param>
        ''' <param name="e">オブジェクトのイベント詳細</param>
        ''' <remarks>イベントは「Changed」</remarks>
        Private Sub _Text_Change(ByVal sender As Object, ByVal e As EventArgs) Handles _Text.Changed
            ' Page edits inside the Note are forwarded with the Pack as sender, under the same
            ' MaskOnText rule that applies to replacing the Note.
            If (Me._Direct And DirectMask.MaskOnText) = DirectMask.MaskOnText Then
                RaiseEvent Changed(Me, New System.EventArgs)
            End If
        End Sub

#End Region

    End Class
End Namespace
