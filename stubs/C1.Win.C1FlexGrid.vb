' Stand-in for the ComponentOne C1FlexGrid control: only the members ZenveVan calls, written from its callers.
' ColumnInfo: "Nome|Nome:Largura|..." (one entry per column, width in pixels); row 0 shows the names.
Imports System.ComponentModel

Namespace C1.Win.C1FlexGrid

    Public Enum CheckEnum
        Unchecked
        Checked
    End Enum

    Public Enum ClearFlags
        Content
        UserData
    End Enum

    Public Enum SelectionModeEnum
        Row
    End Enum

    Public Enum VisualStyle
        Office2007Blue
    End Enum

    Public Class CellStyle
        Public Property DataType As Type
        Public Property Format As String
    End Class

    Public Class CellStyleCollection
        Private ReadOnly Estilos As New Dictionary(Of String, CellStyle)(StringComparer.OrdinalIgnoreCase)

        Public Function Add(name As String) As CellStyle
            Add = New CellStyle
            Estilos(name) = Add
        End Function

        Default Public ReadOnly Property Item(name As String) As CellStyle
            Get
                Dim cs As CellStyle = Nothing
                Estilos.TryGetValue(name, cs)
                Return cs
            End Get
        End Property
    End Class

    Public Class RowCollection
        Private ReadOnly Grid As C1FlexGrid
        Public Property DefaultSize As Integer = 20

        Friend Sub New(g As C1FlexGrid)
            Grid = g
        End Sub

        Public Property Count As Integer
            Get
                Return Grid.Linhas.Count
            End Get
            Set(value As Integer)
                Grid.MudaLinhas(value)
            End Set
        End Property

        Public Sub Add()
            Count += 1
        End Sub
    End Class

    Friend Class Celula
        Public Valor As Object
        Public Check As CheckEnum?
        Public Imagem As Image
        Public Estilo As CellStyle
    End Class

    Public Class C1FlexGrid
        Inherits Control
        Implements ISupportInitialize

        Friend ReadOnly Linhas As New List(Of Celula())
        Private Nomes As String() = {}
        Private Larguras As Integer() = {}
        Private mColumnInfo As String = ""
        Private nUpdate As Integer
        Private mRow As Integer = 1
        Private mCol As Integer
        Private mTopRow As Integer = 1
        Private mMouseRow As Integer = -1
        Private mMouseCol As Integer = -1
        Private WithEvents Barra As New VScrollBar With {.Dock = DockStyle.Right, .Minimum = 1, .Visible = False}

        Public ReadOnly Property Rows As RowCollection
        Public ReadOnly Property Styles As New CellStyleCollection
        ''' <summary>
        ''' StyleInfo, SelectionMode and VisualStyle are only stored here and nothing reads them, so
        ''' the selected row is always drawn in full and in system colours, while C1FlexGrid applies
        ''' them to its look.
        ''' </summary>
        Public Property StyleInfo As String
        Public Property SelectionMode As SelectionModeEnum
        Public Property VisualStyle As VisualStyle
        Public Event RowColChange As EventHandler

        Public Sub New()
            Rows = New RowCollection(Me)
            DoubleBuffered = True
            BackColor = SystemColors.Window
            Controls.Add(Barra)
            Linhas.Add(NovaLinha())
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub

        Public Property ColumnInfo As String
            Get
                Return mColumnInfo
            End Get
            Set(value As String)
                mColumnInfo = value
                Dim partes = value.Split("|"c)
                ReDim Nomes(partes.Length - 1)
                ReDim Larguras(partes.Length - 1)
                For i = 0 To partes.Length - 1
                    Dim p = partes(i).Split(":"c)
                    Nomes(i) = p(0).Trim()
                    Larguras(i) = If(p.Length > 1, CInt(p(1)), 80)
                Next
                For r = 0 To Linhas.Count - 1
                    Dim l = Linhas(r)
                    Array.Resize(l, partes.Length)
                    Linhas(r) = l
                Next
                For i = 0 To Nomes.Length - 1
                    Cel(0, i).Valor = Nomes(i)
                Next
                Atualiza()
            End Set
        End Property

        Default Public Property Item(row As Integer, col As Integer) As Object
            Get
                Return Cel(row, col).Valor
            End Get
            Set(value As Object)
                Dim c = Cel(row, col)
                If value IsNot Nothing AndAlso c.Estilo IsNot Nothing AndAlso c.Estilo.DataType IsNot Nothing Then
                    Try
                        value = Convert.ChangeType(value, c.Estilo.DataType)
                    Catch
                    End Try
                End If
                c.Valor = value
                Atualiza()
            End Set
        End Property

        Default Public Property Item(row As Integer, colName As String) As Object
            Get
                Return Item(row, Coluna(colName))
            End Get
            Set(value As Object)
                Item(row, Coluna(colName)) = value
            End Set
        End Property

        Public ReadOnly Property Row As Integer
            Get
                Return If(Linhas.Count < 2, -1, Math.Max(1, Math.Min(mRow, Linhas.Count - 1)))
            End Get
        End Property

        ''' <summary>
        ''' Always equals Row here, whereas in C1FlexGrid RowSel is the far end of a selected range
        ''' and may differ from Row.
        ''' </summary>
        Public ReadOnly Property RowSel As Integer
            Get
                Return Row
            End Get
        End Property

        Public ReadOnly Property Col As Integer
            Get
                Return Math.Max(0, Math.Min(mCol, Nomes.Length - 1))
            End Get
        End Property

        Public ReadOnly Property MouseRow As Integer
            Get
                Return mMouseRow
            End Get
        End Property

        Public ReadOnly Property MouseCol As Integer
            Get
                Return mMouseCol
            End Get
        End Property

        Public Property TopRow As Integer
            Get
                Return mTopRow
            End Get
            Set(value As Integer)
                mTopRow = value
                Atualiza()
            End Set
        End Property

        Public Sub BeginUpdate()
            nUpdate += 1
        End Sub

        Public Sub EndUpdate()
            nUpdate = Math.Max(0, nUpdate - 1)
            Atualiza()
        End Sub

        ''' <summary>
        ''' The flags argument is ignored: every row after row 0 is replaced by empty cells, losing
        ''' values, checks, images and styles alike, whereas in C1FlexGrid the flags choose what is
        ''' cleared.
        ''' </summary>
        Public Sub Clear(flags As ClearFlags)
            For r = 1 To Linhas.Count - 1
                Linhas(r) = NovaLinha()
            Next
            Atualiza()
        End Sub

        Public Sub RemoveItem(index As Integer)
            Linhas.RemoveAt(index)
            Atualiza()
        End Sub

        Public Sub SetCellCheck(row As Integer, col As Integer, check As CheckEnum)
            Cel(row, col).Check = check
            Atualiza()
        End Sub

        Public Sub SetCellImage(row As Integer, col As Integer, newImage As Image)
            Cel(row, col).Imagem = newImage
            Atualiza()
        End Sub

        Public Sub SetCellStyle(row As Integer, col As Integer, newStyle As CellStyle)
            Cel(row, col).Estilo = newStyle
            Atualiza()
        End Sub

        Public Function GetCellStyle(row As Integer, colName As String) As CellStyle
            Return Cel(row, Coluna(colName)).Estilo
        End Function

        Friend Sub MudaLinhas(n As Integer)
            If n < Linhas.Count Then Linhas.RemoveRange(n, Linhas.Count - n)
            While Linhas.Count < n
                Linhas.Add(NovaLinha())
            End While
            Atualiza()
        End Sub

        Private Function NovaLinha() As Celula()
            Return New Celula(Nomes.Length - 1) {}
        End Function

        Private Function Cel(r As Integer, c As Integer) As Celula
            If Linhas(r)(c) Is Nothing Then Linhas(r)(c) = New Celula
            Return Linhas(r)(c)
        End Function

        Private Function Coluna(nome As String) As Integer
            Return Array.FindIndex(Nomes, Function(n) String.Equals(n, nome, StringComparison.OrdinalIgnoreCase))
        End Function

        Private Function Visiveis() As Integer
            Return Math.Max(1, ClientSize.Height \ Rows.DefaultSize - 1)
        End Function

        Private Sub Atualiza()
            If nUpdate > 0 Then Return
            If InvokeRequired Then BeginInvoke(New MethodInvoker(AddressOf Atualiza)) : Return
            mTopRow = Math.Max(1, Math.Min(mTopRow, Linhas.Count - Visiveis()))
            Barra.Visible = Linhas.Count - 1 > Visiveis()
            Barra.LargeChange = Visiveis()
            Barra.Maximum = Math.Max(1, Linhas.Count - 1)
            Barra.Value = mTopRow
            Invalidate()
        End Sub

        Private Sub Barra_Scroll(sender As Object, e As ScrollEventArgs) Handles Barra.Scroll
            mTopRow = e.NewValue
            Invalidate()
        End Sub

        Private Sub MudaCelula(r As Integer, c As Integer)
            If r = Row AndAlso c = Col Then Return
            mRow = r
            mCol = c
            If r < mTopRow Then mTopRow = r
            If r >= mTopRow + Visiveis() Then mTopRow = r - Visiveis() + 1
            Atualiza()
            RaiseEvent RowColChange(Me, EventArgs.Empty)
        End Sub

        Private Function Texto(cl As Celula) As String
            If cl.Valor Is Nothing Then Return ""
            If cl.Estilo IsNot Nothing AndAlso cl.Estilo.Format <> "" AndAlso TypeOf cl.Valor Is IFormattable Then
                Return DirectCast(cl.Valor, IFormattable).ToString(cl.Estilo.Format, Nothing)
            End If
            Return cl.Valor.ToString()
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            If nUpdate > 0 Then Return
            Dim h = Rows.DefaultSize, y = 0, r = 0
            While r < Linhas.Count AndAlso y < ClientSize.Height
                Dim x = 0
                Dim sel = r > 0 AndAlso r = Row
                For c = 0 To Nomes.Length - 1
                    Dim ret As New Rectangle(x, y, Larguras(c), h)
                    Dim cl = Cel(r, c)
                    Using b As New SolidBrush(If(r = 0, SystemColors.Control, If(sel, SystemColors.Highlight, BackColor)))
                        e.Graphics.FillRectangle(b, ret)
                    End Using
                    e.Graphics.DrawRectangle(Pens.Silver, x, y, ret.Width - 1, h - 1)
                    If cl.Imagem IsNot Nothing Then e.Graphics.DrawImage(cl.Imagem, New Rectangle(x + (ret.Width - h) \ 2 + 2, y + 2, h - 4, h - 4))
                    If cl.Check.HasValue Then
                        ControlPaint.DrawCheckBox(e.Graphics, New Rectangle(x + (ret.Width - 13) \ 2, y + (h - 13) \ 2, 13, 13), If(cl.Check = CheckEnum.Checked, ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
                    End If
                    TextRenderer.DrawText(e.Graphics, Texto(cl), Font, ret, If(sel, SystemColors.HighlightText, ForeColor), TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
                    x += ret.Width
                Next
                y += h
                r = If(r = 0, mTopRow, r + 1)
            End While
        End Sub

        Private Sub AchaMouse(p As Point)
            Dim h = Rows.DefaultSize
            Dim r = If(p.Y < h, 0, mTopRow + (p.Y - h) \ h)
            Dim c = -1, x = 0
            For i = 0 To Larguras.Length - 1
                If p.X >= x AndAlso p.X < x + Larguras(i) Then c = i
                x += Larguras(i)
            Next
            If p.Y < 0 OrElse r >= Linhas.Count OrElse c < 0 Then r = -1 : c = -1
            mMouseRow = r
            mMouseCol = c
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            AchaMouse(e.Location)
            MyBase.OnMouseMove(e)
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            mMouseRow = -1
            mMouseCol = -1
            MyBase.OnMouseLeave(e)
        End Sub

        ''' <summary>
        ''' A click only moves the cursor and no cell ever enters edit mode, while C1FlexGrid edits
        ''' cells unless AllowEditing is turned off.
        ''' </summary>
        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            Focus()
            AchaMouse(e.Location)
            If mMouseRow > 0 Then MudaCelula(mMouseRow, mMouseCol)
            MyBase.OnMouseDown(e)
        End Sub

        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            TopRow = mTopRow - Math.Sign(e.Delta) * 3
            MyBase.OnMouseWheel(e)
        End Sub

        Protected Overrides Sub OnResize(e As EventArgs)
            MyBase.OnResize(e)
            Atualiza()
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Return keyData = Keys.Up OrElse keyData = Keys.Down OrElse keyData = Keys.Left OrElse keyData = Keys.Right OrElse MyBase.IsInputKey(keyData)
        End Function

        ''' <summary>
        ''' Only the four arrow keys move the cursor here; C1FlexGrid also navigates with keys such
        ''' as Page Up, Page Down, Home and End.
        ''' </summary>
        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            MyBase.OnKeyDown(e)
            If Linhas.Count < 2 Then Return
            Select Case e.KeyCode
                Case Keys.Up : MudaCelula(Math.Max(1, Row - 1), Col)
                Case Keys.Down : MudaCelula(Math.Min(Linhas.Count - 1, Row + 1), Col)
                Case Keys.Left : MudaCelula(Row, Math.Max(0, Col - 1))
                Case Keys.Right : MudaCelula(Row, Math.Min(Nomes.Length - 1, Col + 1))
            End Select
        End Sub

    End Class

End Namespace
