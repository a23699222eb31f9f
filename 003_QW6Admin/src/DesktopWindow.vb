Imports System.Windows.Forms

''' <summary>
''' Returns a DesktopWindow, use in a common dialog's ShowDialog method
''' </summary>
''' <remarks></remarks>
Public Class DesktopWindow : Implements IWin32Window

	''' <summary>
	''' Returns 0 as the desktop window's handle.
	''' </summary>
	''' <value></value>
	''' <returns></returns>
	Public ReadOnly Property Handle() As System.IntPtr Implements System.Windows.Forms.IWin32Window.Handle
		Get
			' A zero handle means no owning form, so a dialog shown with this window is owned by
			' the desktop.
			Return New IntPtr(0)
		End Get
	End Property

End Class
