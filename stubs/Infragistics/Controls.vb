' Stand-in for the Infragistics WinForms controls (no registry serves them): the simple
' controls ElviLor's files name. Each is the nearest WinForms control.
Imports System.ComponentModel

Namespace Infragistics.Win.Misc

    ''' <summary>
    ''' A panel with a thin border, used as a group box by the designer files (DateWeek,
    ''' DateMonth, GetMonthDay). It has no caption, so child controls keep the positions the
    ''' designer gave them.
    ''' </summary>
    Public Class UltraGroupBox
        Inherits Panel
        Implements ISupportInitialize
        Private _viewStyle As GroupBoxViewStyle = GroupBoxViewStyle.Default
        Public Sub New()
            Me.ResizeRedraw = True
        End Sub
        Public Property ViewStyle As GroupBoxViewStyle
            Get
                Return _viewStyle
            End Get
            Set(ByVal value As GroupBoxViewStyle)
                _viewStyle = value
                Me.Invalidate()
            End Set
        End Property
        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
        End Sub
        Private Sub EndInit() Implements ISupportInitialize.EndInit
        End Sub
        Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
            MyBase.OnPaint(e)
            Dim border As Color = SystemColors.ControlDark
            If _viewStyle = GroupBoxViewStyle.Office2003 Then border = Color.FromArgb(59, 97, 156)
            ControlPaint.DrawBorder(e.Graphics, Me.ClientRectangle, border, ButtonBorderStyle.Solid)
        End Sub
    End Class

    ''' <summary>A plain button.</summary>
    Public Class UltraButton
        Inherits Button
    End Class

End Namespace

Namespace Infragistics.Win.UltraWinGrid

    ''' <summary>A drop-down list; GGL.EMKeyPressText only checks for it with TypeOf.</summary>
    Public Class UltraCombo
        Inherits ComboBox
    End Class

End Namespace
