Imports System.Windows.Forms

Partial Public Class HZHRM
    ''' <summary>
    ''' Builds skill trees from TabHRMSkillsGroup, where SkillsTopType holds the parent's
    ''' SkillsName. It can build either a tree of groups only, or groups with the individual skills
    ''' from TabHRMSkillsDY added as leaves.
    ''' </summary>
    Public Class HRMSkills

        Public Sub LoadSkillsTree(ByVal TreeView As TreeView)
            Dim sql As String = ""
            sql += "SELECT " + vbCrLf
            sql += "[SkillsName], [SkillsText], [SkillsTopType], " + vbCrLf
            sql += "[Top_Skills], [DisableLoge], [Sort]" + vbCrLf
            sql += "FROM [TabHRMSkillsGroup]" + vbCrLf
            ' All group rows are read once, and the same table is reused by nodea at every depth.
            Dim Tablx As DataTable = dataset(sql).Tables(0)
            TreeView.Nodes.Clear()
            For Each row As DataRow In Tablx.Rows
                Dim node As New TreeNode
                ' Roots are the rows whose Top_Skills column holds the literal text "Top_Skills".
                ' They are tagged the same way so callers can recognise them.
                If row("Top_Skills") = "Top_Skills" Then
                    node.Text = row("SkillsText")
                    node.Tag = "Top_Skills"
                    node.Name = row("SkillsName")
                    Me.nodea(node, Tablx)
                    TreeView.Nodes.Add(node)
                    TreeView.ExpandAll()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Recursively adds under Topnode each row whose SkillsTopType equals Topnode.Name, then
        ''' descends into that child. The whole table is scanned per node, and a parent cycle in the
        ''' data would recurse without end.
        ''' </summary>
        Public Function nodea(ByVal Topnode As TreeNode, ByVal Tab As DataTable) As TreeNode
            For Each row As DataRow In Tab.Rows

                ' Rows with a null parent are skipped without comparison.
                If row("SkillsTopType") Is DBNull.Value Then
                ElseIf Topnode.Name = row("SkillsTopType") Then
                    Dim child As New TreeNode
                    child.Text = row("SkillsText")
                    child.Name = row("SkillsName")
                    Topnode.Nodes.Add(child)
                    Me.nodea(child, Tab)
                End If
            Next
            Return Topnode
        End Function

        ''' <summary>
        ''' Unions the group rows with one row per skill from TabHRMSkillsDY. A skill row has an
        ''' empty SkillsName, its own name as SkillsText, its SkillsGroup as parent, and an empty
        ''' Top_Skills, so each skill lands as a leaf under its group.
        ''' </summary>
        Public Sub LoadSkills(ByVal TreeView As TreeView)
            Dim sql As String = ""
            sql += "SELECT " + vbCrLf
            sql += "[SkillsName],[SkillsText], [SkillsTopType]," + vbCrLf
            sql += "[Top_Skills]FROM [TabHRMSkillsGroup] " + vbCrLf
            sql += "union all" + vbCrLf
            sql += "select '',SkillsName,SkillsGroup,''from TabHRMSkillsDY " + vbCrLf

            Dim Tablx As DataTable = dataset(sql).Tables(0)
            TreeView.Nodes.Clear()
            For Each row As DataRow In Tablx.Rows
                Dim node As New TreeNode
                ' Skill rows have an empty Top_Skills, so only group rows can become roots here.
                If row("Top_Skills") = "Top_Skills" Then
                    node.Text = row("SkillsText")
                    node.Tag = "Top_Skills"
                    node.Name = row("SkillsName")
                    Me.nodeaA(node, Tablx)
                    TreeView.Nodes.Add(node)
                    TreeView.ExpandAll()
                End If
            Next
        End Sub

        ''' <summary>
        ''' Works like nodea, but also sets the icon: ImageIndex 0 for skill leaves and 1 for
        ''' groups. A leaf's Name is empty, so recursing into it attaches any row whose
        ''' SkillsTopType is an empty string rather than null.
        ''' </summary>
        Public Function nodeaA(ByVal Topnode As TreeNode, ByVal Tab As DataTable) As TreeNode
            For Each row As DataRow In Tab.Rows

                If row("SkillsTopType") Is DBNull.Value Then
                ElseIf Topnode.Name = row("SkillsTopType") Then
                    Dim child As New TreeNode
                    child.Text = row("SkillsText")
                    child.Name = row("SkillsName")
                    ' An empty SkillsName marks a row that came from TabHRMSkillsDY.
                    If row("SkillsName").ToString = "" Then
                        child.ImageIndex = 0
                    Else
                        child.ImageIndex = 1
                    End If

                    Topnode.Nodes.Add(child)
                    Me.nodeaA(child, Tab)
                End If
            Next
            Return Topnode
        End Function
    End Class

End Class
