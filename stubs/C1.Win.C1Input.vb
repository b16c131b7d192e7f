' Stand-in for the ComponentOne C1NumericEdit control: only the members ZenveVan calls, written from its callers.
' A TextBox that holds a Double; typed text reaches Value through ValidateText (also on leaving the box).
Imports System.ComponentModel

Namespace C1.Win.C1Input

    ''' <summary>
    ''' Only None is declared here and in FormatTypeEnum, while the library's enums list many named
    ''' values.
    ''' </summary>
    Public Enum VisualStyle
        None
    End Enum

    Public Enum FormatTypeEnum
        None
    End Enum

    <Flags>
    Public Enum FormatInfoInheritFlags
        None = 0
    End Enum

    Public Class CalculatorInfo
        Public Property BackColor As Color
        Public Property VisualStyle As VisualStyle
        Public Property VisualStyleBaseStyle As VisualStyle
    End Class

    Public Class FormatInfo
        Public Property FormatType As FormatTypeEnum
        Public Property Inherit As FormatInfoInheritFlags
    End Class

    Public Class C1NumericEdit
        Inherits TextBox
        Implements ISupportInitialize

        Private mValue As Double
        Public Event ValueChanged As EventHandler
        Public Property BorderColor As Color
        Public ReadOnly Property Calculator As New CalculatorInfo
        Public Property CustomFormat As String = ""
        Public Property DataType As Type = GetType(Double)
        Public ReadOnly Property DisplayFormat As New FormatInfo
        Public Property FormatType As FormatTypeEnum
        Public Property ImagePadding As Padding
        Public Property VisualStyleBaseStyle As VisualStyle

        Public Sub New()
            Text = Formatado()
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            Text = Formatado()
        End Sub

        Public Property Value As Object
            Get
                Return mValue
            End Get
            Set(value As Object)
                Dim v = If(value Is Nothing OrElse IsDBNull(value), 0R, Convert.ToDouble(value))
                Dim mudou = v <> mValue
                mValue = v
                Text = Formatado()
                If mudou Then RaiseEvent ValueChanged(Me, EventArgs.Empty)
            End Set
        End Property

        Public Sub ValidateText()
            Dim v As Double
            If Text = Formatado() Then Return
            If Double.TryParse(Text, Globalization.NumberStyles.Any, Nothing, v) Then Value = v Else Text = Formatado()
        End Sub

        Private Function Formatado() As String
            Return mValue.ToString(CustomFormat)
        End Function

        Protected Overrides Sub OnValidating(e As CancelEventArgs)
            ValidateText()
            MyBase.OnValidating(e)
        End Sub

    End Class

End Namespace
