Option Strict On

''' <summary>
''' A text box with a small browse button at its right edge. The form's designer adds TextBox to
''' Controls and lays it out; the button takes the width that is left.
''' </summary>
Public Class TextBoxWithButton
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised with the button as sender, so a handler reaches this control through its Parent.
    ''' </summary>
    Public Event CommandClicked(ByVal sender As Object, ByVal e As System.EventArgs)

    Private m_oTextBox As New TextBox
    Private WithEvents m_cmdCommand As New Button
    Private m_oToolTip As New ToolTip

    Public Sub New()
        MyBase.New()

        m_cmdCommand.Text = "..."
        m_cmdCommand.Width = 24
        m_cmdCommand.Dock = DockStyle.Right
        Me.Controls.Add(m_cmdCommand)

    End Sub

    Public ReadOnly Property TextBox() As TextBox
        Get
            Return m_oTextBox
        End Get
    End Property

    Public Property CommandEnabled() As Boolean
        Get
            Return m_cmdCommand.Enabled
        End Get
        Set(ByVal Value As Boolean)
            m_cmdCommand.Enabled = Value
        End Set
    End Property

    Public Property CommandToolTip() As String
        Get
            Return m_oToolTip.GetToolTip(m_cmdCommand)
        End Get
        Set(ByVal Value As String)
            m_oToolTip.SetToolTip(m_cmdCommand, Value)
        End Set
    End Property

    Public Property FlatStyle() As FlatStyle
        Get
            Return m_cmdCommand.FlatStyle
        End Get
        Set(ByVal Value As FlatStyle)
            m_cmdCommand.FlatStyle = Value
        End Set
    End Property

    ''' <summary>
    ''' The text box's text.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            Return m_oTextBox.Text
        End Get
        Set(ByVal Value As String)
            m_oTextBox.Text = Value
        End Set
    End Property

    Private Sub m_cmdCommand_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles m_cmdCommand.Click
        RaiseEvent CommandClicked(sender, e)
    End Sub

End Class
