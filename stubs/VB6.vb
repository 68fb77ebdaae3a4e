' Stand-in for the VB6 compatibility library (Microsoft.VisualBasic.Compatibility.VB6): only
' the members the plug-in calls.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Windows.Forms

Namespace Microsoft.VisualBasic.Compatibility.VB6

    ''' <summary>
    ''' Fixed at 15 twips per pixel in this stub, which is the ratio at 96 DPI; the real library
    ''' takes the ratio from the screen's actual resolution.
    ''' </summary>
    Public Module Support
        Private Const TwipsPerPixel As Double = 15

        Public Function CopyArray(ByVal Src As Object) As Object
            If Src Is Nothing Then Return Nothing
            Return DirectCast(Src, Array).Clone()
        End Function

        <System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.NoInlining)>
        Public Function GetEXEName() As String
            Return System.Reflection.Assembly.GetCallingAssembly().GetName().Name
        End Function

        Public Function TwipsToPixelsX(ByVal X As Double) As Double
            Return X / TwipsPerPixel
        End Function

        Public Function TwipsToPixelsY(ByVal Y As Double) As Double
            Return Y / TwipsPerPixel
        End Function

        Public Function PixelsToTwipsX(ByVal X As Double) As Double
            Return X * TwipsPerPixel
        End Function

        Public Function PixelsToTwipsY(ByVal Y As Double) As Double
            Return Y * TwipsPerPixel
        End Function

        ' VB6 style "s" is the seconds of a date/time without a leading zero.
        Public Function Format(ByVal Expression As Object, Optional ByVal Style As String = "") As String
            If Style = "s" Then Return CStr(CDate(Expression).Second)
            Return Global.Microsoft.VisualBasic.Strings.Format(Expression, Style)
        End Function
    End Module

    Public Class FixedLengthString
        Private m_Length As Integer
        Private m_Value As String

        Public Sub New(ByVal Length As Integer)
            m_Length = Length
            m_Value = New String(" "c, Length)
        End Sub

        Public Property Value() As String
            Get
                Return m_Value
            End Get
            Set(ByVal v As String)
                If v Is Nothing Then v = ""
                If v.Length > m_Length Then m_Value = v.Substring(0, m_Length) Else m_Value = v.PadRight(m_Length)
            End Set
        End Property

        Public Overrides Function ToString() As String
            Return m_Value
        End Function
    End Class

    ' A control array of buttons: one Click event for all of them, told apart by index.
    Public Class ButtonArray
        Inherits Component
        Implements ISupportInitialize

        Private m_Buttons As New Dictionary(Of Short, Button)
        Private m_Indexes As New Dictionary(Of Button, Short)

        Public Event Click(ByVal sender As Object, ByVal e As EventArgs)

        Public Sub New(ByVal Container As IContainer)
            If Container IsNot Nothing Then Container.Add(Me)
        End Sub

        Public Sub SetIndex(ByVal Btn As Button, ByVal Index As Short)
            m_Buttons(Index) = Btn
            m_Indexes(Btn) = Index
            AddHandler Btn.Click, AddressOf OnButtonClick
        End Sub

        Public Function GetIndex(ByVal Sender As Object) As Short
            Return m_Indexes(DirectCast(Sender, Button))
        End Function

        Default Public ReadOnly Property Item(ByVal Index As Short) As Button
            Get
                Return m_Buttons(Index)
            End Get
        End Property

        Private Sub OnButtonClick(ByVal sender As Object, ByVal e As EventArgs)
            RaiseEvent Click(sender, e)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
    End Class

End Namespace
