' Shows the folders under a root path as a checkbox tree so the user can pick folders to exclude,
' and keeps the choice in a StringCollection of lower-cased full paths. LoadFolders builds the
' tree recursively through FillTree, checking each node whose path is already in the collection. A
' "<+>" prefix, on the stored entry and on the node text, marks a folder whose subfolders are
' excluded too. On OK, CommitExcludedFolders rebuilds the collection from the checked nodes. Set
' ExcludedFolders before LoadFolders so existing exclusions appear checked.
Option Strict On
Option Explicit On 

Imports System.IO
Imports System.Collections.Specialized

Public Class frmExcludeFolders
    Inherits System.Windows.Forms.Form

    Private m_colExcludedFolders As StringCollection

    Public Property ExcludedFolders() As StringCollection
        Get
            Return m_colExcludedFolders
        End Get
        Set(ByVal Value As StringCollection)
            m_colExcludedFolders = Value
        End Set
    End Property

    Public Sub LoadFolders(ByVal sPath As String)
        trvFolders.BeginUpdate()

        trvFolders.Nodes.Clear()
        Dim n As TreeNode
        ' The root node gets no Tag, and CommitExcludedFolders walks only its descendants, so the
        ' root path itself is never stored.
        n = trvFolders.Nodes.Add(sPath)

        FillTree(n, sPath)

        trvFolders.Nodes(0).Expand()

        trvFolders.EndUpdate()
    End Sub

    Private Sub FillTree(ByVal oNode As TreeNode, ByVal sDirectory As String)
        Dim I As Integer
        Dim oChildNode As TreeNode
        Dim sDirs() As String

        ' A folder the user may not list is shown without subfolders.
        Try
            sDirs = Directory.GetDirectories(sDirectory)
        Catch ex As UnauthorizedAccessException
            Exit Sub
        End Try
        If sDirs.Length > 0 Then
            For I = 0 To sDirs.Length - 1
                oChildNode = oNode.Nodes.Add(Path.GetFileName(sDirs(I)))
                oChildNode.Tag = sDirs(I)
                If Not m_colExcludedFolders Is Nothing Then
                    ' Paths are compared in lower case, so matching holds only because
                    ' CommitExcludedFolders also stores entries lower-cased.
                    If m_colExcludedFolders.Contains(sDirs(I).ToLower) Then
                        oChildNode.Checked = True
                    ElseIf m_colExcludedFolders.Contains("<+>" & sDirs(I).ToLower) Then
                        oChildNode.Checked = True
                        ' The marker on the node text is the only record of the subfolder flag
                        ' that CommitExcludedFolders and the checkbox read back.
                        oChildNode.Text = "<+>" & oChildNode.Text
                    End If
                End If
                ' Recursion continues below excluded folders as well, so nested exclusions are
                ' still shown checked.
                FillTree(oChildNode, sDirs(I))
            Next
        End If
    End Sub

    Private Sub CommitExcludedFolders(ByVal oParentNode As TreeNode)
        Dim oChildNode As TreeNode
        For Each oChildNode In oParentNode.Nodes
            If oChildNode.Checked Then
                ' A marked node is stored as "<+>" plus its path, and an unchecked node is skipped
                ' whether marked or not.
                If VBLeft(oChildNode.Text, 3) = "<+>" Then
                    m_colExcludedFolders.Add("<+>" & CStr(oChildNode.Tag).ToLower)
                Else
                    m_colExcludedFolders.Add(CStr(oChildNode.Tag).ToLower)
                End If
            End If
            CommitExcludedFolders(oChildNode)
        Next
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        If m_colExcludedFolders Is Nothing Then
            m_colExcludedFolders = New StringCollection
        Else
            ' Clearing in place means a collection handed in through ExcludedFolders is itself
            ' rewritten.
            m_colExcludedFolders.Clear()
        End If
        Try
            CommitExcludedFolders(trvFolders.Nodes(0))
        Catch ex As Exception
            MsgBox(ex.ToString)
            ' On failure the list ends up empty, yet the dialog still closes with OK.
            m_colExcludedFolders.Clear()
        End Try
        DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub chkExcludeSubfolders_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkExcludeSubfolders.CheckedChanged
        If chkExcludeSubfolders.Checked Then
            If VBLeft(trvFolders.SelectedNode.Text, 3) <> "<+>" Then
                trvFolders.SelectedNode.Text = "<+>" & trvFolders.SelectedNode.Text
            End If
        Else
            If VBLeft(trvFolders.SelectedNode.Text, 3) = "<+>" Then
                ' Drops the three-character marker, e.g. "<+>Docs" becomes "Docs".
                trvFolders.SelectedNode.Text = VBRight(trvFolders.SelectedNode.Text, trvFolders.SelectedNode.Text.Length - 3)
            End If
        End If
    End Sub

    Private Sub trvFolders_AfterSelect(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles trvFolders.AfterSelect

        UpdateExcludeSubfoldersCheckbox()

    End Sub

    ''' <summary>
    ''' Setting the checkbox to False raises its CheckedChanged handler, which strips "&lt;+&gt;"
    ''' from the selected node, so unchecking a folder also drops its subfolder flag.
    ''' </summary>
    Private Sub UpdateExcludeSubfoldersCheckbox()
        If Not trvFolders.SelectedNode Is Nothing Then
            If trvFolders.SelectedNode.Checked Then
                chkExcludeSubfolders.Enabled = True
                chkExcludeSubfolders.Checked = (VBLeft(trvFolders.SelectedNode.Text, 3) = "<+>")
            Else
                chkExcludeSubfolders.Checked = False
                chkExcludeSubfolders.Enabled = False
            End If
        End If

    End Sub

    Private Sub trvFolders_AfterCheck(ByVal sender As Object, ByVal e As TreeViewEventArgs) Handles trvFolders.AfterCheck

        UpdateExcludeSubfoldersCheckbox()

    End Sub
End Class
