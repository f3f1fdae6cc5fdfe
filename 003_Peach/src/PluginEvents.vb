' Registers the plugin's drawing, grip and explode overrules and its document and editor event
' handlers, then replaces certain property commands with custom edit dialogs for the one object
' just selected. SetWindowIcon adds the overrules once, guarded by theOverrule, and attaches the
' handlers. DocumentActivated attaches the lock-mode and selection handlers again for each newly
' active document when IsAddEvent finds none from this class. ed_SelectionAdded stores a lone
' selected object in 属性块, and DocumentLockModeChanged reads it when a properties, prop or
' propertiesclose command takes the lock. The object's XData code picks a dialog, the command is
' vetoed, the open-close transaction commits only on an accepting result, and 属性块 is cleared.
Imports Autodesk.AutoCAD.Runtime
Imports Autodesk.AutoCAD.ApplicationServices
Imports Autodesk.AutoCAD.DatabaseServices
Imports Autodesk.AutoCAD.EditorInput
Imports Autodesk.AutoCAD.Geometry
Imports Autodesk.AutoCAD.Colors

Public Class PluginEvents

    ''' <summary>
    ''' True in a 64-bit process, where IntPtr.Size is 8, and False in a 32-bit one where it is 4;
    ''' it is set on every SetWindowIcon call.
    ''' </summary>
    Public Shared IS3263 As Boolean
    ''' <summary>
    ''' Besides being registered for Line, a non-Nothing value shows that the menu and all overrules
    ''' were already added, so a later SetWindowIcon call skips that block.
    ''' </summary>
    Public Shared theOverrule As DrawRuleLine
    ''' <summary>
    ''' Set to True by any double click and set back to False at the end of each dialog branch in
    ''' DocumentLockModeChanged.
    ''' </summary>
    Private Shared Veto As Boolean = False
    ''' <summary>
    ''' Id of the object from the last selection batch that held exactly one object, otherwise Null;
    ''' each handled property command resets it to Null after use.
    ''' </summary>
    Public Shared 属性块 As ObjectId
    <CommandMethod("SetWindowIcon")>
    Public Shared Sub SetWindowIcon22()

    End Sub

    Public Shared Sub SetWindowIcon()
        IS3263 = IntPtr.Size = 8
        If theOverrule Is Nothing Then
            MenuGroup.AddMenu()
            theOverrule = New DrawRuleLine
            Overrule.AddOverrule(RXObject.GetClass(GetType(Line)), theOverrule, False)
            Overrule.AddOverrule(RXObject.GetClass(GetType(Line)), New DrawaSteelLine, False)
            Overrule.AddOverrule(RXObject.GetClass(GetType(Line)), New GripSteelLine, False)
            Overrule.AddOverrule(RXObject.GetClass(GetType(BlockReference)), New Grip_BlockReference, False)
            Overrule.AddOverrule(RXObject.GetClass(GetType(BlockReference)), New BlockReference_ObjectRule, False)
            Overrule.AddOverrule(RXObject.GetClass(GetType(Line)), New OverrulelineGrip, False)
            Overrule.AddOverrule(RXObject.GetClass(GetType(Line)), New LineExplode, False)
            Overrule.AddOverrule(RXObject.GetClass(GetType(MText)), New MtextExplode, False)

            Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline)), New DrawRulePolyline, False)
            Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline)), New OverrulePolylineGrip, False)
            Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline)), New SpecialGrip, False)
            Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline)), New DrawSpecialLine, False)
            Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline)), New PolylineExplode, False)
            Overrule.AddOverrule(RXObject.GetClass(GetType(Polyline)), New MBClassDraw, False)
            Overrule.AddOverrule(RXObject.GetClass(GetType(DBText)), New DrawaSteelText, False)
            Overrule.AddOverrule(RXObject.GetClass(GetType(MText)), New EMtext, False)
            ' Registered overrules act only while the global Overruling switch is on; the Regen
            ' then redraws existing entities through the new draw overrules.
            Overrule.Overruling = True
            Application.DocumentManager.MdiActiveDocument.Editor.Regen()
        End If
        ' These handlers are attached on every call, outside the guard; SelectionAdded is bound
        ' only to the editor of the document active now.
        AddHandler Application.DocumentManager.DocumentLockModeChanged, AddressOf PluginEvents.DocumentLockModeChanged
        AddHandler Application.BeginDoubleClick, AddressOf PluginEvents.ApplicationBeginDoubleClick
        AddHandler Application.DocumentManager.MdiActiveDocument.Editor.SelectionAdded, AddressOf PluginEvents.ed_SelectionAdded
        AddHandler Application.DocumentManager.DocumentActivated, AddressOf DocumentActivated
        Register_XData()
    End Sub

    ''' <summary>
    ''' Each document has its own Editor, so the selection handler must be attached to the newly
    ''' active document's editor unless one from this class is already there.
    ''' </summary>
    Public Shared Sub DocumentActivated(ByVal sender As Object, ByVal e As DocumentCollectionEventArgs)
        If e Is Nothing Then
            Exit Sub
        End If
#Disable Warning
        If Not IsAddEvent(Application.DocumentManager, "DocumentLockModeChanged") Then
            AddHandler Application.DocumentManager.DocumentLockModeChanged, AddressOf PluginEvents.DocumentLockModeChanged
        End If
        If Not IsAddEvent(Application.DocumentManager.MdiActiveDocument.Editor, "SelectionAdded") Then
            AddHandler Application.DocumentManager.MdiActiveDocument.Editor.SelectionAdded, AddressOf PluginEvents.ed_SelectionAdded
        End If
#Enable Warning
        Register_XData()
    End Sub

    ''' <summary>
    ''' Returns True when the event n of obj already has a handler of this class, read from the
    ''' event's backing delegate.
    ''' </summary>
    Private Shared Function IsAddEvent(obj As Object, n As String) As Boolean
        ' Reads a non-public instance field named after the event; if the runtime type has no such
        ' field, f is Nothing, the result is False and the caller adds the handler.
        Dim f = obj.[GetType]().GetField(n, System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic)
        Dim d = TryCast(f?.GetValue(obj), [Delegate])
        ' Any handler declared in PluginEvents counts, not just the specific method the caller is
        ' about to attach.
        Return d IsNot Nothing AndAlso d.GetInvocationList().Any(Function(h) h.Method.DeclaringType Is GetType(PluginEvents))
    End Function
    ''' <summary>
    ''' Type overload: True when any public event's add accessor has the method name n; .NET gives
    ''' those accessors an add_ prefix, so only an n that includes the prefix can match.
    ''' </summary>
    Private Shared Function IsAddEvent(obj As System.Type, n As String) As Boolean
        For Each me1 As System.Reflection.EventInfo In obj.GetEvents()
            Dim mim As System.Reflection.MethodInfo = me1.GetAddMethod()
            If (Not mim Is Nothing AndAlso mim.Name = n) Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Shared Sub BeginQuit(sender As Object, e As EventArgs)
    End Sub
    <CommandMethod("SetNothing")>
    Public Shared Sub SetNothing()

    End Sub

    Private Shared Sub ApplicationBeginDoubleClick(ByVal sender As Object, ByVal e As BeginDoubleClickEventArgs)

        Veto = True

    End Sub

    Private Shared Sub DocumentLockModeChanged(ByVal sender As Object, ByVal e As DocumentLockModeChangedEventArgs)
        ' Lowercasing lets PROPERTIES or any other casing match the lowercase cases below.
        Dim a As String = e.GlobalCommandName.ToLower
        Select Case a

            Case "properties"
                ' Nothing happens unless ed_SelectionAdded recorded a single object.
                If Not 属性块 = ObjectId.Null Then
                    Try
                        Dim db = HostApplicationServices.WorkingDatabase
                        ' If the dialog is not accepted, the transaction is disposed without
                        ' Commit, so changes made through it are discarded.
                        Using tr = db.TransactionManager.StartOpenCloseTransaction
                            ' The object must be a Line; any other type fails the conversion
                            ' before Veto, falls into the empty Catch, and the properties command
                            ' runs normally.
                            Dim oline As Line = tr.GetObject(属性块, OpenMode.ForRead)
                            Dim x = oline.GetXDataForApplication("ds")
                            If Not x Is Nothing Then
                                ' Entry 0 of the XData holds the application name, so entry 1 is
                                ' the type code; a Line whose ds data is (ds, 12, ...) takes the
                                ' stirrup branch.
                                Select Case x(1).Value
                                    Case 2 ''墙
                                        ' Vetoing cancels the properties command, so the custom
                                        ' dialog is shown instead.
                                        e.Veto()
                                        Command("propertiesclose")
                                        Dim wall As New 墙立筋编辑(oline, x, True)


                                        Dim df = wall.ShowDialog
                                        ' Both OK and No lead to Commit, so the wall dialog's
                                        ' changes are kept in either case.
                                        If df = DialogResult.OK OrElse df = DialogResult.No Then

                                            tr.Commit()

                                        End If
                                        Veto = False


                                    Case 11
                                        e.Veto()
                                        Command("propertiesclose")
                                        Dim f As New BarLineDialog(oline, x)

                                        If f.ShowDialog = DialogResult.OK Then
                                            tr.Commit()
                                        End If
                                        Veto = False
                                    Case 12
                                        e.Veto()
                                        Command("propertiesclose")
                                        ' GuJinDau wraps the XData for StirrupDialog; its Buff is
                                        ' written back only after OK and when isNull is False, and
                                        ' UpgradeOpen first makes the line writable.
                                        Dim ada As New GuJinDau(x)
                                        Dim df As New StirrupDialog(ada)



                                        If df.ShowDialog = DialogResult.OK Then
                                            If Not ada.isNull() Then
                                                oline.UpgradeOpen()
                                                oline.XData = ada.Buff
                                                tr.Commit()

                                            End If
                                        End If
                                        Veto = False
                                End Select
                            End If


                        End Using
                    Catch

                    End Try

                    属性块 = ObjectId.Null
                End If


            ' Block references tagged "L" with code 2 go to 墙体属性. It is given the transaction, so
            ' its edits land only if OK leads to Commit.
            Case "prop"
                If Not 属性块 = ObjectId.Null Then
                    Try
                        Dim db = HostApplicationServices.WorkingDatabase
                        Using tr = db.TransactionManager.StartOpenCloseTransaction
                            Dim oblock As Entity = tr.GetObject(属性块, OpenMode.ForRead)
                            If TypeOf oblock Is BlockReference Then
                                Dim blk = CType(oblock, BlockReference)
                                Dim tes = blk.GetXDataForApplication("L")
                                If Not tes Is Nothing Then
                                    ' Only code 2 is handled here; other codes leave the prop
                                    ' command unvetoed.
                                    If tes(1).Value = 2 Then
                                        e.Veto()
                                        Dim wall As New 墙体属性(blk, tr, tes)

                                        ' ShowModalDialog parents the form to the host window;
                                        ' propertiesclose is passed to Command on both the OK and
                                        ' the non-OK path.
                                        If Autodesk.AutoCAD.ApplicationServices.Application.ShowModalDialog(wall) = Windows.Forms.DialogResult.OK Then
                                            tr.Commit()
                                            Command("propertiesclose")

                                        Else
                                            Command("propertiesclose")
                                        End If
                                        Veto = False
                                    End If
                                End If
                            End If
                        End Using
                    Catch
                    End Try
                    属性块 = ObjectId.Null
                End If

            Case "propertiesclose"
                If Not 属性块 = ObjectId.Null Then
                    Try
                        Dim db = HostApplicationServices.WorkingDatabase
                        Using tr = db.TransactionManager.StartOpenCloseTransaction
                            ' The object must be a Polyline with XData under application c; codes
                            ' 11, 14 and 30 open SlabDialog, 梁属性 and MBDialog, and any other code
                            ' leaves the command alone.
                            Dim oblock As Polyline = tr.GetObject(属性块, OpenMode.ForRead)
                            Dim x = oblock.GetXDataForApplication("c")
                            If Not x Is Nothing Then


                                If x(1).Value = 11 Then
                                    e.Veto()
                                    Command("propertiesclose")
                                    Dim f As New SlabDialog(oblock, x)
                                    If f.ShowDialog = DialogResult.OK Then
                                        tr.Commit()
                                    End If
                                    Veto = False
                                ElseIf x(1).Value = 14 Then
                                    e.Veto()
                                    Command("propertiesclose")
                                    Dim f As New 梁属性(oblock)
                                    If f.ShowDialog = DialogResult.OK Then
                                        tr.Commit()
                                    End If
                                    Veto = False
                                ElseIf x(1).Value = 30 Then
                                    e.Veto()
                                    Command("propertiesclose")
                                    Dim f As New MBDialog(oblock)
                                    If f.ShowDialog = DialogResult.OK Then
                                        tr.Commit()
                                    End If
                                    Veto = False
                                End If

                            End If
                        End Using
                    Catch
                    End Try
                    属性块 = ObjectId.Null
                End If


        End Select
    End Sub

    Public Shared Sub ed_SelectionAdded(ByVal sender As Object, ByVal e As SelectionAddedEventArgs)
        属性块 = ObjectId.Null
        Try
            ' Because 属性块 is cleared first, a batch of several objects, or an error reading the
            ' batch, leaves it Null, and no dialog opens.
            If e.AddedObjects.Count = 1 Then
                Dim a As SelectedObject = e.AddedObjects(0)
                属性块 = a.ObjectId


            End If
        Catch
        End Try
    End Sub

End Class
