' Holds the two colours of a gradient and reports changes to either one through
' INotifyPropertyChanged. Each setter raises PropertyChanged only when the new colour differs from
' the stored one. NotifyParentProperty marks both colours so a designer editing one also refreshes
' the owning property. The shared presets build a new instance on each read, so changing a
' returned style never alters later reads of that preset.
Imports System.ComponentModel

Public Class GradientRenderStyle
	Implements INotifyPropertyChanged

#Region " Constructors "

	''' <summary>
	''' With no arguments, the gradient runs from the system button-face colour to the button-shadow
	''' colour.
	''' </summary>
	Public Sub New()
		_GradientBegin = SystemColors.ButtonFace
		_GradientEnd = SystemColors.ButtonShadow
	End Sub

	Public Sub New(ByVal gradientBegin As Color, ByVal gradientEnd As Color)
		_GradientBegin = gradientBegin
		_GradientEnd = gradientEnd
	End Sub

#End Region
    Private _GradientBegin As Color
    Private _GradientEnd As Color

#Region " Properties "
    <NotifyParentProperty(True)> _
    Public Property GradientBegin() As Color
        Get
            Return _GradientBegin
        End Get
        Set(ByVal value As Color)
            ' Color.Equals compares the colour's name and known-colour state as well as its ARGB
            ' value. A named colour replaced by an unnamed one with the same ARGB therefore still
            ' counts as a change and raises the event.
            If (_GradientBegin.Equals(value) = False) Then
                Me._GradientBegin = value
                Me.OnPropertyChanged("GradientBegin")
            End If
        End Set
    End Property
    <NotifyParentProperty(True)> _
    Public Property GradientEnd() As Color
        Get
            Return _GradientEnd
        End Get
        Set(ByVal value As Color)
            If (_GradientEnd.Equals(value) = False) Then
                Me._GradientEnd = value
                Me.OnPropertyChanged("GradientEnd")
            End If
        End Set
    End Property

#End Region


#Region " Static Members "

	Shared ReadOnly Property DefaultStyle() As GradientRenderStyle
		Get
			Return New GradientRenderStyle(Color.FromArgb(CInt(CByte(203)), CInt(CByte(225)), CInt(CByte(252))), Color.FromArgb(CInt(CByte(125)), CInt(CByte(165)), CInt(CByte(224))))
		End Get
	End Property

	Shared ReadOnly Property HoverStyle() As GradientRenderStyle
		Get
			Return New GradientRenderStyle(Color.FromArgb(CInt(CByte(255)), CInt(CByte(255)), CInt(CByte(222))), Color.FromArgb(CInt(CByte(255)), CInt(CByte(203)), CInt(CByte(136))))
		End Get
	End Property

	Shared ReadOnly Property SelectedStyle() As GradientRenderStyle
		Get
			Return New GradientRenderStyle(Color.FromArgb(CInt(CByte(254)), CInt(CByte(128)), CInt(CByte(62))), Color.FromArgb(CInt(CByte(255)), CInt(CByte(223)), CInt(CByte(154))))
		End Get
	End Property

	Shared ReadOnly Property TitleStyle() As GradientRenderStyle
		Get
			Return New GradientRenderStyle(Color.FromArgb(CInt(CByte(89)), CInt(CByte(135)), CInt(CByte(214))), Color.FromArgb(CInt(CByte(12)), CInt(CByte(64)), CInt(CByte(154))))
		End Get
	End Property

#End Region

#Region " INotifyPropertyChanged Members "

    ''' <summary>
    ''' RaiseEvent does nothing when no handler is attached, so this is safe to call before anything
    ''' subscribes.
    ''' </summary>
    Protected Sub OnPropertyChanged(ByVal propertyName As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged(ByVal sender As Object, ByVal e As System.ComponentModel.PropertyChangedEventArgs) Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

#End Region

End Class
