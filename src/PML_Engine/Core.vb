' Interprets short text-drawing macros held by named Pack objects and renders their text onto a
' caller-supplied Graphics. Packs are kept in two places: a list that fixes their order and a
' hashtable keyed by name. Run walks the packs and hands each one to Recite, which parses the
' macro into commands such as PRINT, LOCATE, COLOR, FONT and the transform commands. Font, brush,
' alignment and gradient settings are Static locals inside Recite, so they carry over between
' packs and between runs, while the pen position lives in _LastPoint. Target must be set before
' any pack draws, measures or transforms. When DebugMode is on, each command appends one
' comma-separated line to TraceData.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text

Namespace PML_Engine
Public Class Core
    ''' <summary>
    ''' Holds pack names in registration order, and this order is what Run and CALL index ranges
    ''' follow. Add stores each name exactly as given, while the lookup members upper-case their key
    ''' first.
    ''' </summary>
    Private _OrderList As List(Of String)
    Private _PackList As Hashtable
    Private _Target As Graphics
    Private _LastPoint As Point
    Private _Debug As Boolean
    Private _TraceData As String

    Public Sub New()
        _OrderList = New List(Of String)
        _PackList = New Hashtable
    End Sub
    Public WriteOnly Property Target() As Graphics
        Set(ByVal Value As Graphics)
            _Target = Value
        End Set
    End Property
    Public Property DebugMode() As Boolean
        Get
            Return _Debug
        End Get

        Set(ByVal Value As Boolean)
            _Debug = Value
        End Set
    End Property
    Public ReadOnly Property TraceData() As String
        Get
            Return _TraceData
        End Get
    End Property
    ''' <summary>
    ''' A duplicate name makes Hashtable.Add throw after the name has already been appended to
    ''' _OrderList. The Changed subscription is what makes a pack redraw itself when it changes.
    ''' </summary>
    Public Sub Add(ByVal Value As Pack)
        _OrderList.Add(Value.Name)
        _PackList.Add(Value.Name, Value)
        AddHandler Value.Changed, AddressOf Changed
    End Sub
    ''' <summary>
    ''' The key must name a registered pack, because the handler is detached from the stored object
    ''' before anything is removed.
    ''' </summary>
    Public Sub Delete(ByVal Key As String)
        Dim TempKey As String = UCase(Key)
        RemoveHandler CType(_PackList(TempKey), Pack).Changed, AddressOf Changed
        _OrderList.Remove(TempKey)
        _PackList.Remove(TempKey)
    End Sub
    ''' <summary>
    ''' The count is narrowed to Byte, so more than 255 packs overflows on read.
    ''' </summary>
    Public ReadOnly Property Count() As Byte
        Get
            Return _PackList.Count
        End Get
    End Property
    Default Public Property Pack(ByVal Key As String) As Pack
        Get
            Return _PackList(UCase(Key))
        End Get
        Set(ByVal Value As Pack)
            _PackList(UCase(Key)) = Value
        End Set
    End Property
    ''' <summary>
    ''' Re-runs only the pack that raised the event, so Start and Completed fire around that single
    ''' pack.
    ''' </summary>
    Private Sub Changed(ByVal sender As Object, ByVal e As EventArgs)
        Run(CType(sender, Pack).Name)
    End Sub
    ReadOnly Property TextPageCount(ByVal Key As String) As Integer
        Get
            Return CType(_PackList(UCase(Key)), Pack).GetTextPageCount
        End Get
    End Property
    Public Property LastPoint() As Point
        Get
            Return _LastPoint
        End Get
        Set(ByVal Value As Point)
            _LastPoint = Value
        End Set
    End Property
    Public Property LastPoint_X() As Integer
        Get
            Return _LastPoint.X
        End Get
        Set(ByVal Value As Integer)
            _LastPoint.X = Value
        End Set
    End Property
    Public Property LastPoint_Y() As Integer
        Get
            Return _LastPoint.Y
        End Get
        Set(ByVal Value As Integer)
            _LastPoint.Y = Value
        End Set
    End Property
    ''' <summary>
    ''' Clears the trace, then recites every pack in registration order except those whose Skip is
    ''' true. The Start and Completed events bracket the whole pass.
    ''' </summary>
    Public Sub Run()
        Dim Key As String
        _TraceData = ""
        RaiseEvent Start(Me, New System.EventArgs)
        For Each Key In _OrderList
            If Not _PackList(Key).Skip Then
                Recite(Key)
            End If
        Next
        RaiseEvent Completed(Me, New System.EventArgs)
    End Sub
    ''' <summary>
    ''' Recites exactly the given names in the given order and ignores Skip. Each key is upper-cased
    ''' before lookup.
    ''' </summary>
    Public Sub Run(ByVal ParamArray Keys() As String)
        Dim Key As String
        _TraceData = ""
        RaiseEvent Start(Me, New System.EventArgs)
        For Each Key In Keys
            Recite(UCase(Key))
        Next
        RaiseEvent Completed(Me, New System.EventArgs)
    End Sub
    Public Event Start As StartEventHandler
    Public Event Completed As CompletedEventHandler
    Delegate Sub StartEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    Delegate Sub CompletedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)
    ''' <summary>
    ''' These Static locals belong to this Core instance and keep their values across packs and
    ''' runs. For example, a FONT command in one pack still applies when a later pack or a later Run
    ''' prints.
    ''' </summary>
    Private Sub Recite(ByVal Key As String)
        Static FontName As String = "ＭＳ ゴシック"
        Static FontSize As Integer = 9
        Static FontStyle As System.Drawing.FontStyle = FontStyle.Regular
        Static TempFont As New Font(FontName, FontSize, FontStyle)
        Static TextBrush As New SolidBrush(Color.White)
        Static CharacterAlignmentDataArray() As String = {"LEFT", "TOP"}
        Static GradientFlag As Boolean = False
        Static GradientPoint() As Color = {Color.White, Color.Black}

        ' A macro is a ":"-separated list of commands, each shaped NAME/OPTION=arg1,arg2. For
        ' example, "P/N=1,2" yields the name P, the option N and the arguments 1 and 2.
        Dim CommandList() As String = Split(_PackList(Key).Macro(), ":")
        Dim SubDataSet() As String = Nothing
        Dim SubCommandName As String
        Dim Flag As Boolean = False

        For Each SubCommandList As String In CommandList
            Dim TempCommand As String
            Dim Temp1, Temp2 As Integer
            Dim ParameterData() As String
            Dim SubCommandData() As String
            ' Appending "=" ensures SubCommandData(1) exists even for commands written without
            ' arguments. Anything after a second "=" is dropped.
            If InStr(SubCommandList, "=") = 0 Then
                SubCommandList = SubCommandList & "="
            End If
            SubCommandData = Split(SubCommandList, "=")
            ParameterData = Split(SubCommandData(0), "/")
            For Temp1 = 0 To ParameterData.Length - 1
                ParameterData(Temp1) = UCase(ParameterData(Temp1)).Trim
            Next
            SubCommandName = ParameterData(0)
            Select Case SubCommandName
                ' An empty command also stops the pack. "P=0::P=1" therefore prints only once, and
                ' a trailing ":" simply ends the macro.
                Case "END", ""
                    SubDataSet = Nothing
                    Flag = True

                Case "CALL", "CL", "_"
                    Dim StartKey As Integer = 0
                    Dim EndKey As Integer = 0
                    Dim LoopCount As Integer = 0
                    SubDataSet = New String() {"", "", ""}
                    Parameter_Decoder(SubCommandData(1), SubDataSet)
                    ' A name not found gives index -1. A blank start means the first pack, and a
                    ' blank end means the start pack alone.
                    If SubDataSet(0) <> "" Then StartKey = _OrderList.IndexOf(SubDataSet(0))
                    If SubDataSet(1) <> "" Then EndKey = _OrderList.IndexOf(SubDataSet(1)) Else EndKey = StartKey
                    If SubDataSet(2) <> "" Then LoopCount = SubDataSet(2)
                    ' Runs LoopCount+1 passes. For example, with the order A,B,C, "CALL=A,C,1"
                    ' recites A, B, C twice, skipping the pack currently being recited.
                    For Temp1 = 0 To LoopCount
                        ' In VB True is -1, so subtracting (StartKey = EndKey) adds 1 when both
                        ' ends match, giving step 1. Otherwise the step is +1 or -1 toward the end
                        ' index, so reverse ranges also work.
                        For Temp2 = StartKey To EndKey Step Math.Sign(EndKey - StartKey) - (StartKey = EndKey)
                            TempCommand = _OrderList(Temp2)
                            If TempCommand <> Key Then Recite(TempCommand)
                        Next
                    Next

                Case "PRINT", "P", "?"
                    Dim StringPoint As Integer = 0
                    Dim StartPoint As Integer = 1
                    Dim Length As Integer = 0
                    Dim ReciteWord As String
                    Dim DrawStringSize As SizeF
                    Dim DrawPoint As Point
                    SubDataSet = New String() {"", "", ""}
                    Parameter_Decoder(SubCommandData(1), SubDataSet)
                    ' The arguments are a Text index, a 1-based start character and a length,
                    ' where 0 means the rest of the string. For example, "P=0,3,2" on "HELLO"
                    ' draws "LL".
                    If SubDataSet(0) <> "" Then StringPoint = SubDataSet(0)
                    If SubDataSet(1) <> "" Then StartPoint = SubDataSet(1)
                    If SubDataSet(2) <> "" Then Length = SubDataSet(2)
                    If Length = 0 Then
                        ReciteWord = Mid(CType(_PackList(Key), Pack).Text(StringPoint), StartPoint)
                    Else
                        ReciteWord = Mid(CType(_PackList(Key), Pack).Text(StringPoint), StartPoint, Length)
                    End If
                    DrawStringSize = Me.GetDrawStringSize(ReciteWord, TempFont)
                    DrawPoint = _LastPoint
                    ' Alignment shifts the draw point so that _LastPoint becomes the right or
                    ' centre edge. Values other than the ones listed draw as LEFT or TOP.
                    Select Case CharacterAlignmentDataArray(0)
                        Case "LEFT", "L"
                        Case "RIGHT", "R"
                            DrawPoint.X = DrawPoint.X - DrawStringSize.Width
                        Case "CENTER", "C"
                            DrawPoint.X = DrawPoint.X - (DrawStringSize.Width \ 2)
                    End Select

                    Select Case CharacterAlignmentDataArray(1)
                        Case "TOP", "T"
                        Case "BOTTOM", "B"
                            DrawPoint.Y = DrawPoint.Y - DrawStringSize.Height
                        Case "CENTER", "C"
                            DrawPoint.Y = DrawPoint.Y - (DrawStringSize.Height \ 2)
                    End Select
                    If Not (GradientFlag) Then
                        _Target.DrawString(ReciteWord, TempFont, TextBrush, DrawPoint)

                    ElseIf ReciteWord <> "" Then
                        With DrawPoint
                            Dim GradientBrush As New LinearGradientBrush(DrawPoint, New Point(DrawPoint.X + DrawStringSize.Width, DrawPoint.Y _
                            + DrawStringSize.Height), GradientPoint(0), GradientPoint(1))
                            _Target.DrawString(ReciteWord, TempFont, GradientBrush, DrawPoint)
                            GradientBrush.Dispose()

                        End With
                    End If


                    Dim MoveFlag As String = "Normal"
                    If ParameterData.Length > 1 Then
                        Select Case ParameterData(1)
                            Case "NOMOVE", "N"
                                MoveFlag = "NoMove"
                            Case "NORETURN", "NR"
                                MoveFlag = "NoReturn"
                        End Select
                    End If

                    ' The normal form acts like a newline: X returns to 0 and Y drops by the text
                    ' height. NR keeps Y and advances X by the width. For example, from (30,40)
                    ' with text measuring 50 by 12, normal gives (0,52) and NR gives (80,40).
                    If MoveFlag <> "NoMove" Then
                        _LastPoint.X += IIf(MoveFlag = "Normal", -_LastPoint.X, DrawStringSize.Width)
                        _LastPoint.Y += IIf(MoveFlag = "Normal", DrawStringSize.Height, 0)
                    End If

                ' LOCATE with the S option offsets the current position. Otherwise it sets the
                ' position absolutely, and a missing coordinate counts as 0, so a bare LOCATE goes
                ' to (0,0).
                Case "LOCATE", "L", "MOVE", "M"
                    Dim DrawPoint As New Point(0, 0)
                    Dim Type As String = ""
                    If ParameterData.Length > 1 Then Type = ParameterData(1)
                    SubDataSet = New String() {"", ""}
                    Parameter_Decoder(SubCommandData(1), SubDataSet)
                    If SubDataSet(0) <> "" Then DrawPoint.X = SubDataSet(0)
                    If SubDataSet(1) <> "" Then DrawPoint.Y = SubDataSet(1)
                    Select Case Type
                        Case "STEP", "S"
                            LastPoint += CType(DrawPoint, Size)

                        Case Else
                            LastPoint = DrawPoint

                    End Select
                Case "ALIGN", "A"
                    SubDataSet = New String() {"", ""}
                    Parameter_Decoder(SubCommandData(1), SubDataSet)
                    ' Blank arguments reset each axis to LEFT or TOP. Values are stored unchecked,
                    ' and PRINT treats unknown ones as the defaults.
                    CharacterAlignmentDataArray(0) = IIf(SubDataSet(0) = "", "LEFT", SubDataSet(0))
                    CharacterAlignmentDataArray(1) = IIf(SubDataSet(1) = "", "TOP", SubDataSet(1))

                Case "COLOR", "C"
                    Dim Type As String = ""
                    If ParameterData.Length > 1 Then Type = ParameterData(1)
                    ' Every COLOR command leaves gradient mode first, so only the GRADIENT form
                    ' turns it back on. An unknown option also just ends gradient mode.
                    If GradientFlag Then GradientFlag = False
                    Select Case Type
                        Case "", "1"
                            SubDataSet = New String() {""}
                            Parameter_Decoder(SubCommandData(1), SubDataSet)
                            Dim Color1 As Integer = TextBrush.Color.ToArgb
                            ' The trailing "&" makes Val read a hex literal as a Long, and its low
                            ' 32 bits are taken as the signed ARGB value, so &HFFFF0000 is opaque
                            ' red. The top byte is alpha, so 16711680 (no alpha byte) draws fully
                            ' transparent.
                            If SubDataSet(0) <> "" Then Color1 = CInt(CLng(Val(SubDataSet(0) & "&")) << 32 >> 32)
                            TextBrush.Color = Color.FromArgb(Color1)

                        Case "RGB", "3"
                            Dim Color1 As Byte()
                            Dim Temp As Byte
                            SubDataSet = New String() {"", "", ""}
                            Parameter_Decoder(SubCommandData(1), SubDataSet)
                            Color1 = New Byte() {0, 0, 0}
                            For Temp = 0 To CByte(Color1.Length - 1)
                                ' Components convert to Byte, so values outside 0 to 255 throw,
                                ' and blanks stay 0. The three-argument FromArgb always yields an
                                ' opaque colour.
                                If SubDataSet(Temp) <> "" Then Color1(Temp) = SubDataSet(Temp)
                            Next
                            TextBrush.Color = Color.FromArgb(Color1(0), Color1(1), Color1(2))

                        Case "ARGB", "4"
                            Dim Color1 As Byte()
                            Dim Temp As Byte
                            SubDataSet = New String() {"", "", "", ""}
                            Parameter_Decoder(SubCommandData(1), SubDataSet)
                            Color1 = New Byte() {0, 0, 0, 0}
                            For Temp = 0 To CByte(Color1.Length - 1)
                                ' The argument order is alpha, red, green, blue. A blank alpha
                                ' stays 0, so "C/ARGB=,255" produces invisible red.
                                If SubDataSet(Temp) <> "" Then Color1(Temp) = SubDataSet(Temp)
                            Next
                            TextBrush.Color = Color.FromArgb(Color1(0), Color1(1), Color1(2), Color1(3))

                        Case "GRADIENT", "G"
                            SubDataSet = New String() {"", ""}
                            Parameter_Decoder(SubCommandData(1), SubDataSet)
                            ' Each end colour is read with Val and passed to FromArgb without the
                            ' Long masking that the single-colour form uses.
                            If SubDataSet(0) <> "" Then GradientPoint(0) = Color.FromArgb(Val(SubDataSet(0)))
                            If SubDataSet(1) <> "" Then GradientPoint(1) = Color.FromArgb(Val(SubDataSet(1)))
                            GradientFlag = True

                    End Select

                Case "FONT", "F"
                    Dim Type As String = ""
                    If ParameterData.Length > 1 Then Type = ParameterData(1)

                    Select Case Type
                        ' The reset options restore the default name, size and style before the
                        ' arguments are applied. Without them, blank arguments keep the current
                        ' font settings.
                        Case "RESET", "RS", "R", "NEW", "N"
                            FontName = "ＭＳ ゴシック"
                            FontSize = 9
                            FontStyle = FontStyle.Regular
                    End Select
                    SubDataSet = New String() {"", "", ""}
                    Parameter_Decoder(SubCommandData(1), SubDataSet)
                    If SubDataSet(0) <> "" Then FontName = SubDataSet(0)
                    If SubDataSet(1) <> "" Then FontSize = Val(SubDataSet(1))
                    If SubDataSet(2) <> "" Then
                        Dim Temp As Byte
                        ' Style letters toggle with Xor rather than set. On bold text, "F=,,B"
                        ' turns bold off, and "BB" leaves the style unchanged. The decoder
                        ' upper-cases the letters, so lower case works too.
                        For Temp = 0 To CByte(SubDataSet(2).Length - 1)
                            Select Case Mid(SubDataSet(2), 1 + Temp, 1)
                                Case "B"
                                    FontStyle = FontStyle Xor FontStyle.Bold
                                Case "I"
                                    FontStyle = FontStyle Xor FontStyle.Italic
                                Case "S"
                                    FontStyle = FontStyle Xor FontStyle.Strikeout
                                Case "U"
                                    FontStyle = FontStyle Xor FontStyle.Underline

                            End Select
                        Next
                    End If

                    ' The previous font is disposed before being replaced, because TempFont
                    ' persists in a Static.
                    TempFont.Dispose()
                    TempFont = New Font(FontName, FontSize, FontStyle)

                Case "ANTIALIAS", "AA"
                    SubDataSet = New String() {""}
                    Parameter_Decoder(SubCommandData(1), SubDataSet)
                    ' Arguments are upper-cased, so "on" also enables antialiasing. Any other
                    ' value, including blank, restores the system default.
                    Select Case SubDataSet(0)
                        Case "ON"
                            _Target.TextRenderingHint = TextRenderingHint.AntiAlias

                        Case Else
                            _Target.TextRenderingHint = TextRenderingHint.SystemDefault

                    End Select

                Case "TRANSLATE", "T"
                    Dim DrawPoint As New Point(0, 0)

                    SubDataSet = New String() {"", ""}
                    Parameter_Decoder(SubCommandData(1), SubDataSet)
                    If SubDataSet(0) <> "" Then DrawPoint.X = SubDataSet(0)
                    If SubDataSet(1) <> "" Then DrawPoint.Y = SubDataSet(1)
                    ' TRANSLATE, SCALE and ROTATE compose with whatever world transform the
                    ' Graphics already has, and they remain on the caller's Graphics after Run.
                    ' Only RESET clears them.
                    _Target.TranslateTransform(DrawPoint.X, DrawPoint.Y)

                Case "SCALE", "S"
                    Dim X As Single = 1
                    Dim Y As Single = 1
                    SubDataSet = New String() {"", ""}
                    Parameter_Decoder(SubCommandData(1), SubDataSet)
                    ' A missing axis keeps a factor of 1, so "S=2" doubles X only.
                    If SubDataSet(0) <> "" Then X = SubDataSet(0)
                    If SubDataSet(1) <> "" Then Y = SubDataSet(1)
                    _Target.ScaleTransform(X, Y)

                Case "ROTATE", "R"
                    Dim X As Single = 0
                    SubDataSet = New String() {""}
                    Parameter_Decoder(SubCommandData(1), SubDataSet)
                    If SubDataSet(0) <> "" Then X = SubDataSet(0)
                    ' The angle is in degrees and is applied about the current origin, so a
                    ' preceding TRANSLATE sets the pivot.
                    _Target.RotateTransform(X)

                Case "RESET", "RS"
                    _Target.ResetTransform()
                    SubDataSet = Nothing

                Case "REM", "'", "!"
                    ' The raw comment text is kept only so that it appears in the trace line.
                    SubDataSet = New String() {SubCommandData(1)}

                Case Else
                    ' Unknown commands draw nothing and are marked with "?" in the trace.
                    SubDataSet = New String() {"?"}

            End Select

            ' Each line reads key, command, option, then the decoded arguments. For example,
            ' "MAIN,P,N,1,2,". A CALL line is written after the lines of the packs it recited.
            If _Debug Then
                If _TraceData <> "" Then _TraceData = _TraceData & vbCrLf
                _TraceData = _TraceData & Key
                _TraceData = _TraceData & "," & ParameterData(0)
                _TraceData = _TraceData & ","
                If ParameterData.Length > 1 Then _TraceData = _TraceData & ParameterData(1)
                If Not (SubDataSet Is Nothing) Then
                    For Each TempData As String In SubDataSet
                        _TraceData = _TraceData & "," & TempData
                    Next
                End If
            End If
            ' END takes effect only after its trace line is written.
            If Flag Then Exit For
        Next
    End Sub
    ''' <summary>
    ''' Fills exactly Result.Length slots. Padding with Length-1 commas guarantees enough fields:
    ''' "5" with three slots becomes "5,," and gives {"5","",""}. Extra arguments beyond the slot
    ''' count are dropped, and all values are upper-cased and trimmed.
    ''' </summary>
    Private Sub Parameter_Decoder(ByVal Source As String, ByRef Result() As String)
        Dim ParameterCount As Byte = CByte(Result.Length)
        Dim Temp As Byte
        Dim ParameterData() As String = Split(Source & StrDup(ParameterCount - 1, ","), ",")
        For Temp = 0 To ParameterCount - 1
            Result(Temp) = UCase(ParameterData(Temp)).Trim
        Next
    End Sub

    ''' <summary>
    ''' Measures through MeasureCharacterRanges with a zero-size rectangle and NoClip, so the result
    ''' reflects the rendered glyph bounds on _Target.
    ''' </summary>
    Private Function GetDrawStringSize(ByVal St As String, ByVal F As Font) As SizeF
        Dim X As CharacterRange()
        Dim rect As RectangleF
        Dim strFmt As StringFormat
        Dim Z As Region()
        Dim StringSize As SizeF
        Dim ZeroSize As SizeF

        If St = "" Then Return New SizeF(0, 0)
        ZeroSize = New SizeF(0, 0)
        ' Trailing half-width or full-width spaces would otherwise not widen the measured box. An
        ' underscore is appended and its own width is subtracted: "AB " is measured as "AB _"
        ' minus "_".
        If St(St.Length - 1) = " " OrElse St(St.Length - 1) = "　" Then
            St = St + "_"
            ZeroSize = GetDrawStringSize("_", F)
        End If
        X = New CharacterRange() {New CharacterRange(0, St.Length)}
        rect = New RectangleF(0, 0, 0, 0)
        strFmt = New StringFormat
        strFmt.FormatFlags = StringFormatFlags.NoClip
        strFmt.SetMeasurableCharacterRanges(X)
        Z = _Target.MeasureCharacterRanges(St, F, rect, strFmt)
        StringSize = New SizeF(Z(0).GetBounds(_Target).Width, Z(0).GetBounds(_Target).Height)
        StringSize.Width = StringSize.Width - ZeroSize.Width
        strFmt.Dispose()
        Z(0).Dispose()

        Return StringSize
    End Function

End Class
End Namespace
