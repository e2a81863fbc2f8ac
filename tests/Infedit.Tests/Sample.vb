Imports Romulus.Nes

''' <summary>
''' Builds what the program builds when it opens a ROM: a ZeldaRom from the sample ROM's bytes and
''' the built-in format's Rom node.
''' </summary>
Friend Module Sample
    Private ReadOnly Image As Byte() = SampleRom.SampleRomWriter.Create()

    Public Function OpenRom() As ZeldaRom
        Return New ZeldaRom(CType(Image.Clone(), Byte()), Program.RomFormat.GetNode("Rom"))
    End Function

    ''' <summary>A world view as Form1 sets it up after opening a ROM, showing one area.</summary>
    Public Function OpenWorld(ByVal rom As ZeldaRom, ByVal area As Integer) As ZeldaWorldView
        Dim world As New ZeldaWorldView()
        world.Size = New Size(600, 400)
        world.AreaData = rom.Areas(area)
        world.Rom = rom
        world.ReevaluateEmptyScreens()
        world.RedrawAll()
        Return world
    End Function

    ''' <summary>
    ''' Form1 as its Open button leaves it (the file dialog left out), then showing one area as
    ''' chosen in cboArea.
    ''' </summary>
    Public Function OpenForm(ByVal rom As ZeldaRom, ByVal area As Integer) As Form1
        Dim form As New Form1()
        GetType(Form1).GetField("_Rom", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(form, rom)
        CallMember(form, "InitAreaList")
        form.tsaPicker.Rom = rom
        form.worldEditor.TsaSelector = form.tsaPicker
        form.worldEditor.Rom = rom
        form.cboArea.SelectedIndex = area
        form.worldEditor.SelectAnyScreen()
        Return form
    End Function

    Public Function View(ByVal world As ZeldaWorldView, ByVal screen As Integer) As ZeldaScreenView
        Return world.Screens.AllLoadedViews.Cast(Of ZeldaScreenView)().Single(Function(v) v.ScreenID = screen)
    End Function
End Module

''' <summary>Calls a member that the program keeps Protected or Private, as its own callers do.</summary>
Friend Module Members
    Public Function CallMember(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Dim type As Type = target.GetType()
        While type IsNot Nothing
            For Each method As Reflection.MethodInfo In type.GetMethods(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.DeclaredOnly)
                If method.Name = name AndAlso method.GetParameters().Length = args.Length Then Return method.Invoke(target, args)
            Next
            type = type.BaseType
        End While
        Throw New MissingMethodException(target.GetType().Name, name)
    End Function
End Module
