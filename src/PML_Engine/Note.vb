' Holds an ordered list of strings, one per page, whose count is fixed at construction. Replacing
' a page through the default indexer raises Changed, which Pack picks up through its WithEvents
' field.
Namespace PML_Engine
    Public Class Note
        Public Event Changed(ByVal sender As Object, ByVal e As EventArgs)

        Private _Page As Collections.Generic.List(Of String)

        ''' <summary>
        ''' Noteクラスのコンストラクタ
        ''' </summary>
        ''' <param name="Text">メモ</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal Text As String)
            '1ページ目に書き込む
            Me._Page = New Collections.Generic.List(Of String)
            Me._Page.Add(Text)
        End Sub

        ''' <summary>
        ''' Noteクラスのコンストラクタ
        ''' </summary>
        ''' <param name="Text">メモ(複数可)</param>
        ''' <remarks></remarks>
        Public Sub New(ByVal ParamArray Text() As String)
            '複数入れられるに越したことはないけど。
            Me._Page = New Collections.Generic.List(Of String)
            Me._Page.AddRange(Text)
        End Sub

        ''' <summary>
        ''' Only writes raise Changed, and they raise it even when the value is unchanged; an index
        ''' outside 0..Count−1 throws ArgumentOutOfRangeException.
        ''' </summary>
        Default Public Overloads Property Items(ByVal Index As Integer) As String
            Get
                Return Me._Page.Item(Index)
            End Get
            Set(ByVal Value As String)
                Me._Page.Item(Index) = Value
                RaiseEvent Changed(Me, New System.EventArgs)
            End Set
        End Property

        Public ReadOnly Property Count() As Integer
            Get
                Return Me._Page.Count
            End Get
        End Property
    End Class
End Namespace
