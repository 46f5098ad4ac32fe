' Reapplies translated text, positions and sizes from a named resource set onto an existing
' Windows Forms form or menu. UpdateInterfaceForm walks the form's top-level controls through the
' recursive UpdateControl, then sets the form's own caption, location and size.
' UpdateInterfaceMenu keys its lookups by each menu item's Tag. Across all three methods, a
' resource that is missing or zero leaves the current value untouched.
Imports System.Resources
Imports System.Windows.Forms
Imports System.Reflection

Public Class UserInterface

    ''' <summary>
    ''' Shared lookup of translated strings, read from the "SyvaRa.strRosettaStone" resources
    ''' of this assembly.
    ''' </summary>
    Public Shared resManager As ResourceManager = New Resources.ResourceManager("SyvaRa.strRosettaStone", GetType(UserInterface).Assembly)


    Public Shared Sub UpdateInterfaceMenu(ByVal mnuMenuToUpdate As System.Windows.Forms.MenuItem, ByVal strFormToUpdateName As String, ByVal objAssemblyType As Assembly)
        Dim resFormToUpdateScope As ResourceManager = New ResourceManager(strFormToUpdateName, objAssemblyType)

        Dim strMenuText As String = resFormToUpdateScope.GetString(mnuMenuToUpdate.Tag & ".Text")
        If Not strMenuText Is Nothing Then mnuMenuToUpdate.Text = strMenuText

        ' Only direct sub-items are updated, so deeper nested menus keep their text.
        For Each mnuSubMenu As MenuItem In mnuMenuToUpdate.MenuItems
            strMenuText = resFormToUpdateScope.GetString(mnuSubMenu.Tag & ".Text")
            If Not strMenuText Is Nothing Then mnuSubMenu.Text = strMenuText
        Next

    End Sub


    Public Shared Sub UpdateInterfaceForm(ByVal frmFormToUpdate As System.Windows.Forms.Form, ByVal strFormToUpdateName As String, ByVal objAssemblyType As Assembly)
        Dim resFormToUpdateScope As ResourceManager = New ResourceManager(strFormToUpdateName, objAssemblyType)

        Dim pntLocationForm As System.Drawing.Point = New Point()
        Dim szClientSize As System.Drawing.Size = New Size()
        Dim szAutoScaleBaseSize As Size = New Size()

        ' Layout is suspended so the many position and size changes cause one relayout at
        ' ResumeLayout.
        frmFormToUpdate.SuspendLayout()

        For Each ctobjControl As Object In frmFormToUpdate.Controls
            UpdateControl(ctobjControl, resFormToUpdateScope)
        Next
        ' Unlike the control texts, the caption is assigned without checking for a missing
        ' resource.
        frmFormToUpdate.Text = resFormToUpdateScope.GetString("$this.Text")

        ' A missing object arrives as Nothing, and CType turns it into an empty Point, which the
        ' next line treats as "leave as is"; a real location of 0,0 is therefore never applied.
        pntLocationForm = CType(resFormToUpdateScope.GetObject("$this.Location"), Point)

        If pntLocationForm <> New Point Then frmFormToUpdate.Location = pntLocationForm

        szClientSize = CType(resFormToUpdateScope.GetObject("$this.ClientSize"), Size)
        szAutoScaleBaseSize = CType(resFormToUpdateScope.GetObject("$this.AutoScaleBaseSize"), Size)

        If szClientSize <> New Size Then
            If szAutoScaleBaseSize <> New Size Then
                ' Adds a frame allowance to the client size, e.g. base 5x13 and client 292x266
                ' give 298x291.
                szClientSize.Height += (szAutoScaleBaseSize.Height * 2) - 1
                szClientSize.Width += szAutoScaleBaseSize.Width + 1
            End If
            frmFormToUpdate.Size = szClientSize
        End If


        frmFormToUpdate.ResumeLayout()

    End Sub

    ''' <summary>
    ''' The control is typed Object and its members are bound late, so Name, Text, Items, Location
    ''' and HasChildren are resolved at run time.
    ''' </summary>
    Private Shared Sub UpdateControl(ByVal objControlToUpdate As Object, ByVal resManagerFormControls As ResourceManager)
        Dim strObjectText As String = ""
        Dim pntLocation As Point = New Point()
        Dim szSize As Size = New Size()
        Dim intCounter As Integer = 0

        strObjectText = resManagerFormControls.GetString(objControlToUpdate.Name & ".Text")

        If Not strObjectText Is Nothing Then 'Populate the windows basic control.
            objControlToUpdate.Text = strObjectText
        Else
            strObjectText = resManagerFormControls.GetString(objControlToUpdate.Name & ".Items")
            If Not strObjectText Is Nothing Then 'Populate the underlying items of a control
                ' The current item count decides how many keys are read ("Name.Items",
                ' "Name.Items1", up to Count-1); missing keys are skipped, so the list can shrink,
                ' and an empty list still gets the first item.
                intCounter = objControlToUpdate.Items.Count - 1
                objControlToUpdate.Items.Clear()
                objControlToUpdate.Items.Add(strObjectText)
                For intItem As Integer = 1 To intCounter
                    strObjectText = resManagerFormControls.GetString(objControlToUpdate.Name & ".Items" & intItem)
                    If Not strObjectText Is Nothing Then 'Populate the underlying items of a control
                        objControlToUpdate.Items.Add(strObjectText)
                    End If
                Next

            End If
        End If

        pntLocation = CType(resManagerFormControls.GetObject(objControlToUpdate.Name & ".Location"), Point)

        If pntLocation <> New Point Then objControlToUpdate.Location = pntLocation

        szSize = CType(resManagerFormControls.GetObject(objControlToUpdate.Name & ".Size"), Size)

        If szSize <> New Size Then objControlToUpdate.Size = szSize


        If objControlToUpdate.HasChildren Then
            For Each ctobjControl As Object In objControlToUpdate.Controls
                ' Children use the form's resource manager, so their keys share one namespace.
                UpdateControl(ctobjControl, resManagerFormControls)
            Next
        End If

    End Sub

End Class
