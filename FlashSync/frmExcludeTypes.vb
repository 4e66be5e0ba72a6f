' Lets the user edit a list of excluded file extensions, with the list box's DataSource as the
' only storage, and the ExcludedFileTypes property reads and writes that StringCollection
' directly. Adding turns the input into an upper-case extension with a leading dot and skips
' duplicates. Removing deletes the selected entry. Both detach the DataSource, change the
' collection, then bind it again so the list box shows the new contents.
Option Strict On
Option Explicit On 

Imports System.Collections.Specialized

Public Class frmExcludeTypes
    Inherits System.Windows.Forms.Form

    Public Property ExcludedFileTypes() As StringCollection
        Get
            If Not lstTypes.DataSource Is Nothing Then
                Return CType(lstTypes.DataSource, StringCollection)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal Value As StringCollection)
            ' The collection is bound as given, so later adds and removes change the caller's
            ' object.
            lstTypes.DataSource = Value
        End Set
    End Property

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        Dim sFileType As String

        ' InputBox returns an empty string on Cancel, so cancelling adds nothing.
        sFileType = InputBox("Enter the filetype you would like to exclude (Example: .DOC):")
        If sFileType.Length > 0 Then
            If lstTypes.DataSource Is Nothing Then
                lstTypes.DataSource = New StringCollection
            End If
            If Not sFileType.StartsWith(".") Then
                sFileType = "." & sFileType
            End If
            ' For example, "doc" becomes ".doc" and then ".DOC", so entries differing only in case
            ' or dot count as duplicates.
            sFileType = sFileType.ToUpper
            Dim colTypes As StringCollection = CType(lstTypes.DataSource, StringCollection)
            If Not colTypes.Contains(sFileType) Then
                lstTypes.DataSource = Nothing
                colTypes.Add(sFileType)
                lstTypes.DataSource = colTypes
            End If
        End If
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        If Not lstTypes.SelectedItem Is Nothing Then
            Dim sFileType As String = CStr(lstTypes.SelectedItem)
            Dim colTypes As StringCollection = CType(lstTypes.DataSource, StringCollection)
            lstTypes.DataSource = Nothing
            If colTypes.Contains(sFileType) Then
                colTypes.Remove(sFileType)
            End If
            lstTypes.DataSource = colTypes
        End If
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub
End Class
