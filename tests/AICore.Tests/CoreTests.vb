Imports System.Windows.Forms
Imports System.Xml
Imports AI.Core.Antibodies

Public Class AntibodyTests
    <Fact>
    Public Sub GeneOperationsAndCloneOfEachKind()
        Dim ints As New IntAntibody()
        ' IntAntibody takes a Byte gene but refuses an Integer of the same value, so the CByte
        ' here matters.
        Assert.True(ints.AddGene(CByte(5)))
        Assert.False(ints.AddGene(5))
        Assert.True(ints.SetGene(CByte(9), 0))
        Assert.Equal(CByte(9), ints.GetGene(0))
        Dim doubles As New DoubleAntibody()
        doubles.AddGene(1.5)
        ' Setting index 2 on the one-gene list {1.5} fills the gap with 0, giving {1.5, 0, 2.5}.
        ' Reading index 3, past the end, gives Nothing.
        Assert.True(doubles.SetGene(2.5, 2))
        Assert.Equal(New List(Of Double) From {1.5, 0, 2.5}, CType(doubles.Genes, List(Of Double)))
        Assert.Null(doubles.GetGene(3))
        Dim floats As New FloatAntibody()
        floats.AddGene(1.0F)
        ' FloatAntibody likewise refuses a Double, even one equal to the Single already added.
        Assert.False(floats.AddGene(1.0))

        ' For each kind, SetObjectiveValue(1, 7) on empty objectives fills index 0 with 0.
        ' Clearing the clone's genes and changing its objective leave the original's genes and {0,
        ' 7} untouched, while the clone keeps affinity 3.
        For Each ab As Antibody In New Antibody() {ints, doubles, floats}
            ab.Affinity = 3
            ab.SetObjectiveValue(1, 7)
            Dim copy As Antibody = ab.Clone()
            copy.ClearGene()
            copy.ObjectiveValues(1) = 9
            Assert.Equal(3.0, copy.Affinity)
            Assert.NotEqual(0L, ab.AntibodyLength)
            Assert.Equal(New List(Of Double) From {0, 7}, ab.ObjectiveValues)
        Next
    End Sub

    <Fact>
    Public Sub CompareSortsBestFirstByAffinityOrObjective()
        Dim a As New DoubleAntibody With {.Affinity = 1}
        Dim b As New DoubleAntibody With {.Affinity = 3}
        a.SetObjectiveValue(0, 10)
        b.SetObjectiveValue(0, 2)
        Dim list As New List(Of Antibody) From {a, b}
        ' With no index, the comparer puts the higher affinity first (b, 3 before 1). With index
        ' 0, it puts the higher objective first (a, 10 before 2).
        list.Sort(New AntibodyCompare())
        Assert.Same(b, list(0))
        list.Sort(New AntibodyCompare(0))
        Assert.Same(a, list(0))
        ' An objective index past the end makes the two compare as equal.
        Assert.Equal(0, New AntibodyCompare(5).Compare(a, b))
    End Sub
End Class

Public Class ParetoTests
    ''' <summary>
    ''' Builds an antibody that has only objective values and no genes.
    ''' </summary>
    Private Shared Function Ab(ParamArray values() As Double) As Antibody
        Dim result As New DoubleAntibody()
        result.ObjectiveValues = New List(Of Double)(values)
        Return result
    End Function

    <Fact>
    Public Sub DominanceFollowsCostAndBenefitObjectives()
        ' Objective 0 is a cost, so lower is better, and objective 1 is a benefit, so higher is
        ' better. CheckDominance gives 1 when the first dominates, -1 when the second does, -2 for
        ' equal values, and 0 when each wins on one objective.
        Dim pareto As New Pareto(New List(Of ObjectiveInfo) From {
            New ObjectiveInfo With {.IsCostObjecitve = True}, New ObjectiveInfo With {.IsCostObjecitve = False}})
        Assert.Equal(1, pareto.CheckDominance(Ab(1, 5), Ab(2, 5)))
        Assert.Equal(-1, pareto.CheckDominance(Ab(1, 4), Ab(1, 5)))
        Assert.Equal(-2, pareto.CheckDominance(Ab(1, 5), Ab(1, 5)))
        Assert.Equal(0, pareto.CheckDominance(Ab(1, 4), Ab(2, 5)))

        Dim last As Antibody = Ab(2, 5)
        ' (2, 5) dominates (3, 3), while (1, 4) and (2, 5) each win on one objective. Of the two
        ' equal (2, 5) entries only one stays, the later one, at position 1.
        Dim front As List(Of Antibody) = pareto.Rank(New List(Of Antibody) From {Ab(1, 4), Ab(2, 5), Ab(3, 3), last})
        Assert.Equal(2, front.Count)
        Assert.Same(last, front(1))
    End Sub
End Class

Public Class HelperTests
    <Fact>
    Public Sub RandomNumbersStayInTheirRangesAndXmlIsIndented()
        Dim helper As New AiAgorithmsHelper()
        ' The integer overload excludes its upper bound, giving 1 to 3 for (1, 4), and the Double
        ' overload stays in [2, 3). Two hundred draws make a stray value likely to show.
        For i As Integer = 1 To 200
            Dim n As Integer = helper.NextRandomNumber(1, 4)
            Assert.InRange(n, 1, 3)
            Assert.InRange(helper.NextRandomNumber(2.0, 3.0), 2.0, 2.9999999)
        Next
        Dim doc As New XmlDocument()
        doc.LoadXml("<a><b c=""1"" /></a>")
        ' Carriage returns are stripped so the check holds whatever line ending the formatter
        ' writes. Child elements are indented by two spaces.
        Dim text As String = AiAgorithmsHelper.FormatXml(doc.DocumentElement).Replace(vbCr, "")
        Assert.Equal("<a>" & vbLf & "  <b c=""1"" />" & vbLf & "</a>", text)
    End Sub

    <Fact>
    Public Sub StepWithoutOperatorRefusesToRun()
        Dim stepInfo As New AiStepInfo()
        Dim population As New EmptyPopulation()
        Dim message As String = ""
        ' A step with no operator returns False from Execute, and a population holding only that
        ' step returns False from NextGeneration.
        Assert.False(stepInfo.Execute(population, message))
        population.OperateSteps.Add(stepInfo)
        Assert.False(population.NextGeneration())

    End Sub
End Class

Public Class ParameterGridTests
    <Fact>
    Public Sub RangedParameterTakesTypedTextAndTheNumberBoxValue()
        ' A float parameter whose extent domain gives the bounds 0.1 to 1.
        Dim parameter As New AiParameter With {.Caption = "Selection Ratio", .Value = 0.1F,
            .Type = ParameterType.enumFloat, .DomainType = enumParasDomain.enumDomainExtent,
            .DomainValues = New List(Of String) From {"0.1", "1"}}
        Dim rows As New AiParameterProperty.AiOperatorParameters()
        rows.Add(New AiParameterProperty.AiParameterProperty(parameter, "Selection"))
        Dim row As System.ComponentModel.PropertyDescriptor = rows.GetProperties(New Attribute() {})(0)
        ' Typed text, formatted in the current culture to match the converter's parsing, and the
        ' Decimal a number box hands back must both convert and land in the parameter.
        For Each input As Object In New Object() {(0.3).ToString(), 0.5D}
            Dim converter As System.ComponentModel.TypeConverter = row.Converter
            Assert.True(converter.CanConvertFrom(input.GetType()))
            row.SetValue(rows, converter.ConvertFrom(input))
            Assert.Equal(CDbl(input), CDbl(parameter.Value), 6)
        Next
    End Sub
End Class

Public Class ControlTests
    <Fact>
    Public Sub ProgressBarKeepsValuesInItsRange()
        Dim bar As New AIProgressBar()
        ' With the minimum at 10, a value below it is raised to 10, and one far above is lowered
        ' to 100.
        bar.MinValue = 10
        bar.SetValue(5)
        Assert.Equal(10, bar.Value)
        bar.SetValue(500)
        Assert.Equal(100, bar.Value)
    End Sub

    <Fact>
    Public Sub SliderKeepsItsSelectionBelowTheTabsAndPaintsMoreTabs()
        Using window As New Form()
            Dim slider As New AI.Core.Controls.Slider()
            window.Controls.Add(slider)
            window.Show()
            slider.Tabs = New String() {"A", "B", "C"}
            slider.Selected = 1
            Dim mouseDown As Reflection.MethodInfo = GetType(Control).GetMethod("OnMouseDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
            ' OnMouseDown is protected, so it is called by reflection. The point y = 3 * TabHeight
            ' + 5 lies below the third of three tabs, and the selection must stay at 1.
            mouseDown.Invoke(slider, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 5, 3 * slider.TabHeight + 5, 0)})
            Assert.Equal(1, slider.Selected)
            ' Ten tabs, more than before, must paint without throwing.
            slider.Tabs = "0 1 2 3 4 5 6 7 8 9".Split(" "c)
            slider.PaintMe()
        End Using
    End Sub
End Class

Public Class MainWindowTests
    <Fact>
    Public Sub MainWindowJoinsItsControlsInTheHost()
        Using window As New ZENRATOR.MainForm()
            Dim host As AiHost = window.Host
            Assert.IsType(Of AiSOToolsTree)(host.SOTools)
            Assert.NotNull(host.MapControl)
            Assert.Equal("Run Graph", host.GraphControl.ChartAreas(0).Name)
            Assert.Single(host.GraphControl.Titles)
            Assert.IsType(Of ConsoleRichTextBoxWriter)(host.ConsoleOutput)
            Assert.Same(host.ConsoleOutput, host.ConsoleLog)
            Assert.NotNull(host.ProgressBar)
            ' FindForm shows that each control sits inside this window. The progress bar is a
            ' strip item rather than a control, so its owning strip is checked instead.
            For Each control As Control In New Control() {host.SOTools, host.MapControl, host.GraphControl, CType(host.ConsoleOutput, ConsoleRichTextBoxWriter).TextBox}
                Assert.Same(window, control.FindForm())
            Next
            Assert.Same(window, host.ProgressBar.Owner.FindForm())
        End Using
    End Sub
End Class

''' <summary>A population with no antibodies, for running steps.</summary>
Public Class EmptyPopulation
    Inherits Population
    Public Overrides Property PopID As Integer
    Public Overrides Property PopulationSize As Integer
    ''' <summary>
    ''' MaxGeneration and CurGeneration are read-only auto properties, so both stay 0.
    ''' </summary>
    Public Overrides ReadOnly Property MaxGeneration As Integer
    Public Overrides ReadOnly Property CurGeneration As Integer
    ''' <summary>
    ''' There is nothing to build, so initialisation reports success.
    ''' </summary>
    Public Overrides Function InitialPopulation() As Boolean
        Return True
    End Function
    Public Overrides Sub StatisticObjectiveValues()
    End Sub
    Public Overrides Sub UpdatePopulation()
    End Sub
End Class
