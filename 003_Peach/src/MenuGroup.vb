' Builds a "Peach" pull-down menu and a "Peach" toolbar in the host application through the
' late-bound COM_Application object. Each menu item and toolbar button carries a macro of the form
' "^C^C_Name ", which cancels any active command and then runs the named command. AddToolbarFF
' first makes sure an Img folder beside the DLL holds icon files, then adds buttons through
' AddToolButton. It then docks or places the toolbar from stored settings.
Imports System.IO

Public Class MenuGroup

    Public Shared Sub AddMenu()
        ' Any failure jumps to the end, so the menu can be left half built and never inserted into
        ' the menu bar.
        On Error GoTo L0
        Dim _customMainPopMenu_ As Object
        _customMainPopMenu_ = COM_Application.MenuGroups.Item(0).Menus.Add("Peach")

        Dim _PopMenuItem1_ As Object
        ' Using Count + 1 as the index appends each item after the ones already added.
        _PopMenuItem1_ = _customMainPopMenu_.AddMenuItem(_customMainPopMenu_.Count + 1, "Line to Rotated Block", "^C^C_LineToRotatedBlock ")
        _PopMenuItem1_.HelpString = "Line to Rotated Block"

        Dim _PopMenuItem2_ As Object
        _PopMenuItem2_ = _customMainPopMenu_.AddMenuItem(_customMainPopMenu_.Count + 1, "X Value", "^C^C_XValue ")
        _PopMenuItem2_.HelpString = "X Value"

        Dim _customChildPopMenu_ As Object
        _customChildPopMenu_ = _customMainPopMenu_.AddSubMenu(_customMainPopMenu_.Count + 1, "Customize")

        Dim _ChildMenuItem1_ As Object
        ' Submenu items use fixed positions 0 and 1 because the submenu starts empty.
        _ChildMenuItem1_ = _customChildPopMenu_.AddMenuItem(0, "Show Text Under Block", "^C^C_ShowTextUnderBlock ")
        _ChildMenuItem1_.HelpString = "Show Text Under Block"

        Dim _ChildMenuItem2_ As Object
        _ChildMenuItem2_ = _customChildPopMenu_.AddMenuItem(1, "Hide Text Under Block", "^C^C_HideTextUnderBlock ")
        _ChildMenuItem2_.HelpString = "Hide Text Under Block"

        Dim _PopMenuItem3_ As Object
        _PopMenuItem3_ = _customMainPopMenu_.AddMenuItem(_customMainPopMenu_.Count + 1, "Y Value", "^C^C_YValue ")
        _PopMenuItem3_.HelpString = "Y Value"

        Dim _PopMenuItem4_ As Object
        _PopMenuItem4_ = _customMainPopMenu_.AddMenuItem(_customMainPopMenu_.Count + 1, "Panel", "^C^C_Panel ")
        _PopMenuItem4_.HelpString = "Panel"

        Dim _PopMenuItem5_ As Object
        _PopMenuItem5_ = _customMainPopMenu_.AddMenuItem(_customMainPopMenu_.Count + 1, "Tab", "^C^C_Tab ")
        _PopMenuItem5_.HelpString = "Tab"

        Dim _PopMenuItem6_ As Object
        _PopMenuItem6_ = _customMainPopMenu_.AddMenuItem(_customMainPopMenu_.Count + 1, "Settings", "^C^C_Settings ")
        _PopMenuItem6_.HelpString = "Settings"

        ' The menu is only shown once inserted; Count + 1 places it after every existing menu.
        _customMainPopMenu_.InsertInMenuBar(COM_Application.MenuBar.Count + 1)
L0:
    End Sub

    Public Shared Function AddToolbarFF()
        Dim MedtTY As Integer
        Dim ToolBarFF As Object
        ' Icon errors are swallowed, so the toolbar is still built, and buttons whose file is
        ' missing get no bitmap.
        Try
            Dim FolderPath As String = GetDLLPath() + "\Img"

            If IO.Directory.Exists(FolderPath) Then
            Else
                IO.Directory.CreateDirectory(FolderPath)
            End If
            ' Icons are written only when absent, so existing files are left untouched.
            If IO.File.Exists(FolderPath + "\1.ico") Then
            Else
                Dim myicobt As Bitmap = My.Resources.m1
                myicobt.Save(FolderPath + "\1.ico")
            End If
            If IO.File.Exists(FolderPath + "\2.ico") Then
            Else
                Dim myicobt As Bitmap = My.Resources.m2
                myicobt.Save(FolderPath + "\2.ico")
            End If
        Catch ex As Exception
        End Try
        ToolBarFF = COM_Application.MenuGroups.Item(0).Toolbars.Add("Peach")

        AddToolButton(ToolBarFF, "", "Line to Rotated Block", "LineToRotatedBlock", "1.ico")
        AddToolButton(ToolBarFF, "", "Value ", "XValue", "2.ico")
        ' Only 1.ico and 2.ico are written above, so this button gets an image only if 3.ico is
        ' already in the folder.
        AddToolButton(ToolBarFF, "", "Value ", "YValue", "3.ico")
        ' Val of an empty setting yields 0, so with no stored value the toolbar is docked with 0.
        MedtTY = Val(Settin("4.0", "ToolbarType", ""))


        ' Values below 4 are used as dock positions. A value of 4 or more floats the toolbar at
        ' the stored X/Y coordinates.
        If MedtTY < 4 Then
            ToolBarFF.Dock(MedtTY)
        Else
            ToolBarFF.Left = Val(Settin("4.0", "ToolbarX", ""))
            ToolBarFF.Top = Val(Settin("4.0", "ToolbarY", ""))
        End If
        ToolBarFF.Visible = True
        Return ToolBarFF
    End Function

    Private Shared Function AddToolButton(Toolbar As Object, ByVal name As String, ByVal bz As String, ByVal coom As String, ByVal im As String)
        Dim _custToolButton11_ As Object

        ' For example, coom "XValue" gives "^C^C_XValue ".
        Dim cooo As String = "^C^C_" + coom + " "
        _custToolButton11_ = Toolbar.AddToolbarButton("", name, bz, cooo)
        Dim SSNM As String
        SSNM = GetDLLPath() + "\img\" + im
        ' SetBitmaps is skipped for a missing file, leaving the button without an icon.
        If IO.File.Exists(SSNM) Then
            _custToolButton11_.SetBitmaps(SSNM, SSNM)
        End If


        Return _custToolButton11_
    End Function

End Class
