' Entry point: creates the global prg, then takes either the interactive path or the command-line
' path. The interactive path activates progress support, applies option overrides in debug mode
' and runs the main menu dialog. The command-line path can show a recipe, or load, re-analyse,
' auto-save and show a data file. prg is disposed after either path.
Imports ValraBex.Common
Imports ValraBex.Basic
Public Module Ralvinor
    Public prg As cProgram
    Sub Main()
        prg = NewProgram()
        If IsObject(prg) Then
            If Not prg.isCommandLine Then
                cProgress.Active()
                If prg.DebugMode Then
                    DebugCode()
                    TestCode()
                End If
                Dim Menu As New cMainMenuDialog()
                Menu.ShowDialog(CType(Nothing, Form))
            Else
                ' Only the first command path is used. With none, path stays empty: the recipe
                ' branch loads from an empty path, and the analysis branch skips loading and shows
                ' a blank cDataSPC.
                Dim path As String = ""
                If prg.CommandPath.Count <> 0 Then path = prg.CommandPath(0)
                If prg.isShowRecipe Then
                    Dim dat As New cRecipeSPC
                    dat = DirectCast(dat.RecipeLoad(path), cRecipeSPC)
                    If IsObject(dat) Then dat.UseMeasure = False : dat.ShowDialog()
                End If
                If prg.isShowAnalysis Then
                    Dim dat As New cDataSPC
                    If path <> "" Then
                        Dim loaded As Object = cDataSPC.LoadXRD(path)
                        If IsObject(loaded) Then dat = DirectCast(loaded, cDataSPC)
                        ' When the data names a recipe, that recipe's XRD(0) analysis and
                        ' identification replace the file's own before Execute; other XRD entries
                        ' are not touched.
                        If dat.Sample.Recipe <> "" Then
                            Dim rec As cDataSPC = dat.Load(RecipePath(dat.Sample.Recipe & cDataSPC.Extension))
                            If IsObject(rec) Then
                                dat.XRD(0).Analysis = rec.XRD(0).Analysis
                                dat.XRD(0).Identify = rec.XRD(0).Identify
                                dat.Execute()
                            End If
                        End If
                        If prg.isAutoSave Then
                            If IsObject(dat.Sample.DateTime) Then dat.AutoSave(-1)
                        End If
                    End If
                    If Not prg.isAutoClose Then
                        dat.ShowDialog()
                    End If
                End If
            End If
            prg.Dispose()
        End If
    End Sub
    Public Sub DebugCode()
        opt.MainXRF = True
        opt.BaseXRF = True
        opt.MainXRD = False
        opt.BaseXRD = True
        opt.BaseSC = False
        opt.PoleFigure = True
        prg.Engineer = True
    End Sub
    Public Sub TestCode()
    End Sub
End Module
