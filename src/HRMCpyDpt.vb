Imports System.Windows.Forms

Partial Public Class HZHRM
    ''' <summary>
    ''' Builds TreeView hierarchies from TabHRMCPY_dpt. In that table, each row's CPY_dptToptype
    ''' holds the CPY_dptName of its parent, and the value "0" marks a top-level row.
    ''' </summary>
    Public Class HRMCpyDpt

        ''载入申请单位结构框
        Public Sub loadCpyDptTree(ByVal TreeView As TreeView)
            Dim sql As String = "SELECT [CPY_dptName], [CPY_dptText], [CPY_dptToptype], [sort], [Disablelogo] FROM [HZHRM].[dbo].[TabHRMCPY_dpt] "

            ' All rows are loaded once. The same DataTable is then passed to nodea for every
            ' level, so no further queries run while the tree is built.
            Dim Tablx As DataTable = dataset(sql).Tables(0)
            TreeView.Nodes.Clear()
            For Each row As DataRow In Tablx.Rows
                Dim node As New TreeNode
                ' Only rows whose parent is "0" become roots. Roots get the Tag "TopCPY" and
                ' children get no Tag, which lets a caller tell a top node apart.
                If row("CPY_dptToptype").ToString = "0" Then
                    node.Text = row("CPY_dptText")
                    node.Tag = "TopCPY"
                    node.Name = row("CPY_dptName")
                    Me.nodea(node, Tablx)
                    TreeView.Nodes.Add(node)
                    TreeView.ExpandAll()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Recursively attaches under Topnode every row whose CPY_dptToptype equals Topnode.Name,
        ''' then does the same for each new child. Each call scans the whole table. The data must
        ''' contain no parent cycle, because a row naming itself as its parent would recurse without
        ''' end.
        ''' </summary>
        Public Function nodea(ByVal Topnode As TreeNode, ByVal Tab As DataTable) As TreeNode
            For Each row As DataRow In Tab.Rows

                ' Rows with a null parent are skipped here and are never compared.
                If row("CPY_dptToptype") Is DBNull.Value Then
                ElseIf Topnode.Name = row("CPY_dptToptype") Then
                    Dim child As New TreeNode
                    child.Text = row("CPY_dptText")
                    child.Name = row("CPY_dptName")
                    Topnode.Nodes.Add(child)
                    Me.nodea(child, Tab)
                End If
            Next
            Return Topnode
        End Function

        ''' <summary>
        ''' Value is appended verbatim after the FROM clause, for example as a WHERE clause. It also
        ''' decides how root rows are recognised.
        ''' </summary>
        Public Sub loadCpyDptTree(ByVal TreeView As TreeView, ByVal Value As String)
            Dim sql As String = "SELECT [CPY_dptName], [CPY_dptText], [CPY_dptToptype], [sort], [Disablelogo],[Top_CPY] FROM [HZHRM].[dbo].[TabHRMCPY_dpt]  "
            sql += Value

            Dim Tablx As DataTable = dataset(sql).Tables(0)
            TreeView.Nodes.Clear()
            For Each row As DataRow In Tablx.Rows
                Dim node As New TreeNode

                Select Case Value
                    ' With no filter, roots are found exactly as in the other overload: rows whose
                    ' parent is "0".
                    Case ""
                        If row("CPY_dptToptype").ToString = "0" Then
                            node.Text = row("CPY_dptText")
                            node.Tag = "TopCPY"
                            node.Name = row("CPY_dptName")
                            Me.nodea(node, Tablx)
                            TreeView.Nodes.Add(node)
                            TreeView.ExpandAll()
                        End If
                    Case Else
                        ' With a filter, a root is a row whose CPY_dptToptype equals its own
                        ' Top_CPY. For example, a row with parent "A" and Top_CPY "A" becomes a
                        ' root.
                        If row("CPY_dptToptype").ToString = row("Top_CPY") Then
                            node.Text = row("CPY_dptText")
                            node.Tag = "TopCPY"
                            node.Name = row("CPY_dptName")
                            Me.nodea(node, Tablx)
                            TreeView.Nodes.Add(node)
                            TreeView.ExpandAll()
                        End If
                End Select
            Next
            ' Selects the first root after each reload. When the query returns no roots, nothing
            ' is selected.
            If TreeView.Nodes.Count > 0 Then
                Dim Treesel As TreeNode = TreeView.Nodes(0)
                TreeView.SelectedNode = Treesel
            End If
        End Sub

        ''' <summary>
        ''' Follows Parent links recursively and returns the root of the tree that contains the
        ''' given node. A root node returns itself.
        ''' </summary>
        Public Function node(ByVal tree As TreeNode) As TreeNode
            If tree.Parent Is Nothing Then
                Return tree
            End If
            Return node(tree.Parent)
        End Function
    End Class

End Class
