Imports System.Windows.Forms

Public Class DropDownTreeNode
    Inherits TreeNode

    Private m_ComboBox As ComboBox

    Public Sub New()
        m_ComboBox = New ComboBox()
    End Sub

    Public Overloads Property ComboBox() As ComboBox
        Get
            ' The style is set again on every read, so a style changed on the returned control is
            ' reset the next time the property is read.
            m_ComboBox.DropDownStyle = ComboBoxStyle.DropDownList

            Return m_ComboBox
        End Get
        Set(ByVal value As ComboBox)
            m_ComboBox = value
            m_ComboBox.DropDownStyle = ComboBoxStyle.DropDownList
        End Set
    End Property
End Class
