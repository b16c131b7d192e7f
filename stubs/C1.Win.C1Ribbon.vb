' Stand-in for the ComponentOne C1Ribbon control: only the members ZenveVan calls, written from its callers.
' Shows a row of tabs and, for the chosen tab, its visible groups with their buttons; a click on a button raises its Click.
Imports System.ComponentModel

Namespace C1.Framework

    Public Enum AutoSizeElement
        Width
    End Enum

End Namespace

Namespace C1.Win.C1Ribbon

    Public Class RibbonItem
        Public Property Name As String
        Public Property Text As String
        Friend Pai As Object

        Friend Sub Muda()
            If TypeOf Pai Is RibbonItem Then
                CType(Pai, RibbonItem).Muda()
            ElseIf TypeOf Pai Is Control Then
                CType(Pai, Control).Invalidate()
            End If
        End Sub
    End Class

    Public Class RibbonItemCollection(Of T As RibbonItem)
        Inherits ObjectModel.Collection(Of T)
        Private ReadOnly Dono As Object

        Friend Sub New(d As Object)
            Dono = d
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As T)
            MyBase.InsertItem(index, item)
            item.Pai = Dono
            item.Muda()
        End Sub
    End Class

    Public Class RibbonApplicationMenu
        Inherits RibbonItem
    End Class

    Public Class RibbonBottomToolBar
        Inherits RibbonItem
    End Class

    Public Class RibbonConfigToolBar
        Inherits RibbonItem
    End Class

    Public Class RibbonQat
        Inherits RibbonItem
    End Class

    Public Class RibbonTopToolBar
        Inherits RibbonItem
    End Class

    Public Class RibbonTab
        Inherits RibbonItem
        Public ReadOnly Property Groups As RibbonItemCollection(Of RibbonGroup)

        Public Sub New()
            Groups = New RibbonItemCollection(Of RibbonGroup)(Me)
        End Sub
    End Class

    Public Class RibbonGroup
        Inherits RibbonItem
        Public Property Visible As Boolean = True
        Public ReadOnly Property Items As RibbonItemCollection(Of RibbonButton)

        Public Sub New()
            Items = New RibbonItemCollection(Of RibbonButton)(Me)
        End Sub
    End Class

    Public Class RibbonButton
        Inherits RibbonItem
        Public Property Tag As Object
        ''' <summary>
        ''' SmallImage is kept but never drawn, while the library shows it on small buttons; OnPaint
        ''' draws only LargeImage, at 32 by 32.
        ''' </summary>
        Public Property LargeImage As Image
        Public Property SmallImage As Image
        Public Event Click As EventHandler

        Friend Sub Clica()
            RaiseEvent Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Public Class C1Ribbon
        Inherits Control
        Implements ISupportInitialize

        Public ReadOnly Property Tabs As RibbonItemCollection(Of RibbonTab)
        Public Property ApplicationMenuHolder As RibbonApplicationMenu
        Public Property AutoSizeElement As C1.Framework.AutoSizeElement
        Public Property BottomToolBarHolder As RibbonBottomToolBar
        Public Property ConfigToolBarHolder As RibbonConfigToolBar
        Public Property QatHolder As RibbonQat
        Public Property TopToolBarHolder As RibbonTopToolBar
        Public Property LargeImageList As ImageList
        Private Aba As Integer
        Private ReadOnly Alvos As New List(Of KeyValuePair(Of Rectangle, Object))

        Public Sub New()
            Tabs = New RibbonItemCollection(Of RibbonTab)(Me)
            Dock = DockStyle.Top
            DoubleBuffered = True
            BackColor = Color.FromArgb(227, 239, 255)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Invalidate()
        End Sub

        ''' <summary>
        ''' A plain layout of its own, without the library's themed drawing or its shrinking of
        ''' groups when the ribbon is narrow.
        ''' </summary>
        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim g = e.Graphics, x = 4
            Alvos.Clear()
            For i = 0 To Tabs.Count - 1
                Dim r As New Rectangle(x, 2, TextRenderer.MeasureText(Tabs(i).Text, Font).Width + 16, 22)
                If i = Aba Then g.FillRectangle(Brushes.White, r) : g.DrawRectangle(Pens.SteelBlue, r)
                TextRenderer.DrawText(g, Tabs(i).Text, Font, r, ForeColor)
                Alvos.Add(New KeyValuePair(Of Rectangle, Object)(r, i))
                x = r.Right + 2
            Next
            If Aba >= Tabs.Count Then Return
            x = 4
            For Each gr In Tabs(Aba).Groups
                If Not gr.Visible Then Continue For
                Dim caixa As New Rectangle(x, 26, 8, Height - 30)
                For Each b In gr.Items
                    Dim r As New Rectangle(caixa.Right - 4, 30, Math.Max(64, TextRenderer.MeasureText(b.Text, Font).Width + 8), caixa.Height - 26)
                    g.FillRectangle(Brushes.White, r)
                    g.DrawRectangle(Pens.LightSteelBlue, r)
                    If b.LargeImage IsNot Nothing Then g.DrawImage(b.LargeImage, r.X + (r.Width - 32) \ 2, r.Y + 4, 32, 32)
                    TextRenderer.DrawText(g, b.Text, Font, New Rectangle(r.X, r.Y + 40, r.Width, r.Height - 40), ForeColor, TextFormatFlags.HorizontalCenter Or TextFormatFlags.WordBreak)
                    Alvos.Add(New KeyValuePair(Of Rectangle, Object)(r, b))
                    caixa.Width = r.Right + 8 - caixa.X
                Next
                caixa.Width = Math.Max(caixa.Width, TextRenderer.MeasureText(gr.Text, Font).Width + 8)
                g.DrawRectangle(Pens.SteelBlue, caixa)
                TextRenderer.DrawText(g, gr.Text, Font, New Rectangle(caixa.X, caixa.Bottom - 20, caixa.Width, 18), Color.DimGray, TextFormatFlags.HorizontalCenter)
                x = caixa.Right + 4
            Next
        End Sub

        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            Dim alvo = Alvos.Find(Function(a) a.Key.Contains(e.Location)).Value
            If TypeOf alvo Is RibbonButton Then
                CType(alvo, RibbonButton).Clica()
            ElseIf alvo IsNot Nothing Then
                Aba = alvo
                Invalidate()
            End If
        End Sub

    End Class

End Namespace
