' Reads and writes the XML settings of an optimization algorithm run: the problem plug-in, its
' encode, evaluation and output sections, an optional multi-objective processor and the parameters
' of custom operators. Load checks the file and the root element name, then ReadSettings requires
' ProblemDef, AlgorithmDef and Parameters children and reads them in that order, stopping at the
' first failure. The algorithm-specific parts (steps, parameters, terminate conditions and XML
' generation) are must-override methods, so each subclass supplies them. Save and
' GenerateCmdConfigureStr both depend on GenerateConfigureXml, where a Nothing result means
' failure. ProblemFolder and OperatorFolder must be set before Load, because plug-in paths are
' built from them.
Imports System.Xml
Imports AI.Core.AiParameterProperty

Public MustInherit Class AiAlgorithmSettings

#Region "properties"

    ''' <summary>
    ''' Only stored here; Load and Save take the file path as an argument and do not read this
    ''' field.
    ''' </summary>
    Protected m_SettingFile As String = ""
    ''' <summary>
    ''' Get or set configuration file of current OptimizationAlgorithm
    ''' </summary>
    Public Property SettingFile As String
        Get
            Return m_SettingFile
        End Get
        Set(value As String)
            m_SettingFile = value
        End Set
    End Property

    ''' <summary>
    ''' Set both by the SpatialOptimizationProblem setter and by ReadProblemDefInfo from the XML
    ''' attributes before the library is loaded, so these names keep the file's values even when
    ''' loading the plug-in fails.
    ''' </summary>
    Protected m_ProblemLib As String = ""

    ''' <summary>
    ''' Get the Selected SO or MO problem library
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property OptimizationProblemLibrary() As String
        Get
            Return Me.m_ProblemLib
        End Get
    End Property
    Protected m_ProblemClass As String = ""

    ''' <summary>
    ''' Get the Selected SO or MO problem task added by user
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property OptimizationProblemClass() As String
        Get
            Return m_ProblemClass
        End Get
    End Property

    Protected m_Problem As IOptimizationProblem = Nothing

    ''' <summary>
    ''' Get or set Selected Spatial Optimization(SO or MO) problem
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SpatialOptimizationProblem() As IOptimizationProblem
        Get
            Return Me.m_Problem
        End Get
        Set(value As IOptimizationProblem)
            ' The names are cleared before the new problem is stored, so assigning Nothing leaves
            ' both empty rather than holding the previous problem's names.
            m_ProblemClass = ""
            m_ProblemLib = ""
            m_Problem = value
            If Not m_Problem Is Nothing Then
                m_ProblemLib = Me.m_Problem.LibraryName
                m_ProblemClass = Me.m_Problem.ClassName
            End If
        End Set
    End Property

    Protected m_TerminateCondition As AiTerminateCondition

    ''' <summary>
    ''' Get or set AIGA terminal condition, includes circle time and time
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TerminateCondition() As AiTerminateCondition
        Get
            Return m_TerminateCondition
        End Get
        Set(value As AiTerminateCondition)
            m_TerminateCondition = value
        End Set
    End Property

    ''' <summary>
    ''' The setter stores the given list itself and accepts Nothing; callers that kept the old list
    ''' no longer see the settings' list.
    ''' </summary>
    Protected m_OperateSteps As List(Of AiStepInfo) = New List(Of AiStepInfo)

    ''' <summary>
    ''' Get or Set the steps of current OptimizationAlgorithm
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property OperateSteps() As List(Of AiStepInfo)
        Get
            Return m_OperateSteps
        End Get
        Set(value As List(Of AiStepInfo))
            m_OperateSteps = value
        End Set
    End Property

    ''' <summary>
    ''' One helper loads both the problem library and the multi-objective processor library.
    ''' </summary>
    Private m_PluginHelper As New AiPluginHelper
    ''' <summary>
    ''' Joined directly to the library name and ".dll" with no separator added, so it must end with
    ''' a path separator.
    ''' </summary>
    Private m_OperatorFolder As String = ""

    ''' <summary>
    ''' The path saving the operators
    ''' </summary>
    Public Property OperatorFolder() As String
        Get
            Return Me.m_OperatorFolder
        End Get
        Set(value As String)
            Me.m_OperatorFolder = value
        End Set
    End Property

    ''' <summary>
    ''' Same rule as the operator folder: "Problems\" with library "Grid" gives "Problems\Grid.dll",
    ''' but "Problems" would give "ProblemsGrid.dll".
    ''' </summary>
    Private m_ProblemFolder As String = ""

    ''' <summary>
    ''' The path saving the problems
    ''' </summary>
    Public Property ProblemFolder() As String
        Get
            Return Me.m_ProblemFolder
        End Get
        Set(value As String)
            Me.m_ProblemFolder = value
        End Set
    End Property

    Private m_PopParametersUI As AiCustomStepUI = Nothing

#End Region

#Region "MustInherited method"

    ''' <summary>
    ''' ReadAlgorithmStepsInfo and ReadParametersInfo are called by ReadSettings after the problem
    ''' definition; GenerateConfigureXml feeds Save and GenerateCmdConfigureStr and signals failure
    ''' by returning Nothing.
    ''' </summary>
    Public MustOverride Function Get_PopParametersUI() As AiCustomStepUI
    Public MustOverride Function ReadAlgorithmStepsInfo(nStepsInfoNode As XmlElement, ByRef nErrorStr As String) As Boolean
    Public MustOverride Function ReadParametersInfo(nParasInfoNode As XmlElement, ByRef nErrorStr As String) As Boolean
    Public MustOverride Function ReadTerminateConditions(nTerminateInfo As XmlElement, ByRef nErrorStr As String, nTerminateCondition As AiTerminateCondition) As Boolean
    Public MustOverride Function GenerateConfigureXml(ByRef nErrorStr As String) As XmlDocument
    Public MustOverride Sub LoadDefulatSetting()
    Public MustOverride Sub ClearSetting()

#End Region

#Region "read configure from xml file"

    ''' <summary>
    ''' Returns False with nErrorStr set by whichever reader failed; state set by earlier readers,
    ''' such as a loaded problem, is kept.
    ''' </summary>
    Private Function ReadSettings(nConfigRootNode As XmlElement, ByRef nErrorStr As String) As Boolean
        Try
            With nConfigRootNode
                Dim nProbleDefNode As XmlElement = .SelectSingleNode("ProblemDef")
                Dim nAlgorithmDefNode As XmlElement = .SelectSingleNode("AlgorithmDef")
                Dim nParametersNode As XmlElement = .SelectSingleNode("Parameters")

                If nProbleDefNode Is Nothing OrElse nAlgorithmDefNode Is Nothing OrElse nParametersNode Is Nothing Then
                    nErrorStr = TextString.ErrorCfgFile
                    Return False
                End If

                ' The problem definition is read first; if it fails, the step and parameter
                ' readers are not run.
                Dim nValue As Boolean = ReadProblemDefInfo(nProbleDefNode, nErrorStr)
                If Not nValue Then
                    Return False
                End If

                nValue = ReadAlgorithmStepsInfo(nAlgorithmDefNode, nErrorStr)
                If Not nValue Then
                    Return False
                End If

                nValue = ReadParametersInfo(nParametersNode, nErrorStr)
                If Not nValue Then
                    Return False
                End If

            End With

            Return True
        Catch ex As Exception
            nErrorStr = TextString.ErrorCfgFile & ":" & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Loads the problem plug-in named by the Library and Class attributes, lets the problem read
    ''' its own Encode, EvaluationFunction and Output nodes, restores a multi-objective processor if
    ''' present, then copies custom operator parameter values from the Operators node.
    ''' </summary>
    Private Function ReadProblemDefInfo(nProbleDefNode As XmlElement, ByRef nErrorStr As String) As Boolean
        Try
            '  Load Optimization Problem Library
            Me.m_ProblemLib = nProbleDefNode.GetAttribute("Library")
            Me.m_ProblemClass = nProbleDefNode.GetAttribute("Class")
            ' GetAttribute returns an empty string for a missing attribute, so a missing attribute
            ' and an empty one fail the same way.
            If Me.m_ProblemLib = "" OrElse Me.m_ProblemClass = "" Then
                nErrorStr = TextString.ErrorNoSelectSOProblem
                Return False
            Else
                Dim nProblemLibFullName As String = Me.m_ProblemFolder & Me.m_ProblemLib & ".dll"
                If System.IO.File.Exists(nProblemLibFullName) = False Then
                    nErrorStr = TextString.ErrrorProblemPluginNotExist
                    Return False
                End If

                Dim AIProblemObj = Me.m_PluginHelper.LoadLibrary(nProblemLibFullName, Me.m_ProblemClass)
                If AIProblemObj Is Nothing Then
                    ' The message is put in front of whatever nErrorStr already held.
                    nErrorStr = TextString.ErrorInvalidateProblemPlugin & nErrorStr
                    Me.m_Problem = Nothing

                    Return False
                Else
                    Me.m_Problem = DirectCast(AIProblemObj, IOptimizationProblem)
                End If
            End If

            ' All four children are required, even for a problem that declares no custom
            ' operators.
            Dim nEncodeNode As XmlElement = nProbleDefNode.SelectSingleNode("./Encode")
            Dim nEvaluationNode As XmlElement = nProbleDefNode.SelectSingleNode("./EvaluationFunction")
            Dim nOutputNode As XmlElement = nProbleDefNode.SelectSingleNode("./Output")
            Dim nOptimizationOperatorsNode As XmlElement = nProbleDefNode.SelectSingleNode("./Operators")

            If nEncodeNode Is Nothing OrElse nEvaluationNode Is Nothing OrElse nOutputNode Is Nothing OrElse nOptimizationOperatorsNode Is Nothing Then
                ' Unlike the other failures here, this appends to nErrorStr instead of replacing
                ' it.
                nErrorStr &= TextString.ErrorCfgFile
                Return False

            End If

            ' The problem reads its sections in the order encode, evaluation, output; on failure
            ' nErrorStr holds the problem's own message.
            Dim nValue As Boolean = Me.m_Problem.ReadEncodeParameters(nEncodeNode, nErrorStr)
            If Not nValue Then
                Return False
            End If

            nValue = Me.m_Problem.ReadEvaluationParameters(nEvaluationNode, nErrorStr)
            If Not nValue Then
                Return False
            End If

            nValue = Me.m_Problem.ReadOutputParameters(nOutputNode, nErrorStr)
            If Not nValue Then
                Return False
            End If

            ' A problem with several objectives gets back the processor that was saved with it,
            ' from the operator folder, with its function and weights.
            Dim nMOProcessorNode As XmlElement = nProbleDefNode.SelectSingleNode("./MultiObjectiveProcessor")
            ' With a single objective the node is ignored even if present, and without the node
            ' the problem's existing processor is left unchanged.
            If Me.m_Problem.Objectives.Count > 1 AndAlso nMOProcessorNode IsNot Nothing Then
                Dim nMOLibFullName As String = Me.m_OperatorFolder & nMOProcessorNode.GetAttribute("Library") & ".dll"
                If System.IO.File.Exists(nMOLibFullName) = False Then
                    nErrorStr = TextString.ErrorOperatorPluginnotexist
                    Return False
                End If
                Dim nMOProcessor As AiMOProcessor = Me.m_PluginHelper.LoadLibrary(nMOLibFullName, nMOProcessorNode.GetAttribute("Class"))
                If nMOProcessor Is Nothing Then
                    nErrorStr = TextString.ErrorInvalidateMOP
                    Return False
                End If
                ' The processor is initialised with the problem before MethodName is set, and the
                ' parameters are then taken for that stored function name.
                nMOProcessor.InitialParameters(Me.m_Problem)
                nMOProcessor.MethodName = nMOProcessorNode.GetAttribute("Function")
                ' Each parameter of the function is filled from a child element named after it;
                ' the Boolean result is not checked, so an empty or unparsable value keeps the
                ' parameter's previous value.
                For Each nWeight As DictionaryEntry In nMOProcessor.Get_Parameters(nMOProcessor.MethodName)
                    Get_ParametersSetting(nMOProcessorNode, nWeight.Value)
                Next
                Me.m_Problem.MultiObjectiveProcessor = nMOProcessor
            End If

            ' Without custom operators on the problem there is nothing more to read, and the load
            ' succeeds.
            Dim nProblemOperators = Me.m_Problem.CustomOperators
            If nProblemOperators Is Nothing OrElse nProblemOperators.Count <= 0 Then
                Return True
            End If

            If nOptimizationOperatorsNode Is Nothing Then
                Return True
            End If

            ' At most 50 operator elements are visited; any beyond that are not read.
            Dim nNodeCount As Integer = 0

            Dim nNodeElement As XmlElement = nOptimizationOperatorsNode.FirstChild
            While Not nNodeElement Is Nothing AndAlso nNodeCount < 50
                nNodeCount += 1
                Dim nOperatorName As String = nNodeElement.GetAttribute("Name")
                ' Operators in the file that the problem does not declare are skipped, and
                ' declared operators absent from the file keep their current values.
                If Not nProblemOperators.Contains(nOperatorName) Then
                    GoTo NextNode
                End If

                Dim nOpInfo As AiFuntionInfo = DirectCast(nProblemOperators.Item(nOperatorName), AiFuntionInfo)

                Dim nParameters As Hashtable = nOpInfo.Parameters
                If nParameters Is Nothing OrElse nParameters.Count <= 0 Then
                    GoTo NextNode
                End If

                ' Every parameter of a matched operator must have a child element; one missing
                ' element fails the whole read.
                Dim paraEnumerator = nParameters.GetEnumerator()
                While paraEnumerator.MoveNext()
                    Dim nNode As DictionaryEntry = DirectCast(paraEnumerator.Current, DictionaryEntry)
                    Dim nParameterObj As AiParameter = DirectCast(nNode.Value, AiParameter)

                    Dim nParameterNode As XmlElement = nNodeElement.SelectSingleNode("./" & nParameterObj.Name)
                    If nParameterNode Is Nothing Then
                        nErrorStr = TextString.Operator & ":" & nOpInfo.Name & "-" & TextString.Parameter & ":" & nParameterObj.Name & "-" & TextString.ErrorNotSet
                        Return False
                    End If

                    ' A missing value attribute gives an empty string, which fails the numeric
                    ' parses but is stored as-is for other types.
                    Dim strValue As String = nParameterNode.GetAttribute("value")
                    ' TryParse uses the current culture, so "0.5" fails for a float or double
                    ' where the decimal separator is a comma.
                    Select Case nParameterObj.Type
                        Case ParameterType.enumInt
                            Dim valueInt As Integer = 0
                            If Integer.TryParse(strValue, valueInt) Then
                                nParameterObj.Value = valueInt
                            Else
                                nErrorStr = TextString.Operator & ":" & nOpInfo.Name & "-" & TextString.Parameter & ":" & nParameterObj.Name & "-" & TextString.ErrorNotSet
                                Return False
                            End If

                        Case ParameterType.enumFloat
                            Dim valueFloat As Single = 0.0F
                            If Single.TryParse(strValue, valueFloat) Then
                                nParameterObj.Value = valueFloat
                            Else
                                nErrorStr = TextString.Operator & ":" & nOpInfo.Name & "-" & TextString.Parameter & ":" & nParameterObj.Name & "-" & TextString.ErrorNotSet
                                Return False
                            End If

                        Case ParameterType.enumDouble
                            Dim valueDouble As Double = 0.0
                            If Double.TryParse(strValue, valueDouble) Then
                                nParameterObj.Value = valueDouble
                            Else
                                nErrorStr = TextString.Operator & ":" & nOpInfo.Name & "-" & TextString.Parameter & ":" & nParameterObj.Name & "-" & TextString.ErrorNotSet
                                Return False
                            End If

                        ' enumString, enumObject and any other type store the raw attribute text.
                        Case Else
                            nParameterObj.Value = strValue
                    End Select
                End While

' Both skip paths jump here, so the last-child check and advance still run for skipped operators.
NextNode:
                If nNodeElement Is nOptimizationOperatorsNode.LastChild Then
                    Exit While
                End If
                nNodeElement = nNodeElement.NextSibling
            End While

            Return True
        Catch ex As Exception
            ' The bare exception message replaces nErrorStr, without the config-file prefix that
            ' ReadSettings adds.
            nErrorStr = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the value attribute of the child named after the parameter and converts it by
    ''' parameter type; returns False on an empty or unparsable value and leaves Value unchanged in
    ''' that case.
    ''' </summary>
    Public Function Get_ParametersSetting(nParentNode As XmlElement, nPara As AiParameter) As Boolean
        Dim nParaName As String = nPara.Name
        Dim nParaNode As XmlElement
        Dim strValue As String
        nParaNode = CType(nParentNode.SelectSingleNode("./" & nParaName), XmlElement)
        strValue = nParaNode.GetAttribute("value")
        If strValue = "" Then
            Return False
        End If
        Select Case nPara.Type
            Case ParameterType.enumInt
                Dim nValue As Integer = 0
                If Integer.TryParse(strValue, nValue) Then
                    nPara.Value = nValue
                Else
                    Return False
                End If

            Case ParameterType.enumFloat
                Dim nValue As Single = 0.0F
                If Single.TryParse(strValue, nValue) Then
                    nPara.Value = nValue
                Else
                    Return False
                End If

            Case ParameterType.enumDouble
                Dim nValue As Double = 0.0F
                If Double.TryParse(strValue, nValue) Then
                    nPara.Value = nValue
                Else
                    Return False
                End If

            Case Else
                nPara.Value = strValue

        End Select
        Return True
    End Function

    ''' <summary>
    ''' The root element name and nAlgorithmName are compared trimmed and upper-cased, so "ga "
    ''' matches a root element named GA.
    ''' </summary>
    Public Function Load(nSettingFile As String, nAlgorithmName As String, ByRef nErrorStr As String) As Boolean
        Try
            If System.IO.File.Exists(nSettingFile) = False Then
                nErrorStr = TextString.ErrorFileExist
                Return False
            End If

            Dim nConfgxmlDoc As XmlDocument = New XmlDocument
            ' Malformed XML throws here and is reported as the config-file error text with the
            ' exception message appended without a separator.
            nConfgxmlDoc.Load(nSettingFile)
            Dim nCfgRootNode As XmlElement = nConfgxmlDoc.DocumentElement
            If nAlgorithmName.ToUpper.Trim <> nCfgRootNode.Name.ToUpper.Trim Then
                nErrorStr = TextString.ErrorInvalidateCfgFile
                Return False
            End If

            '  Read setting for this SO problem, including problem , evaluation function, encode methods etc.
            Return ReadSettings(nCfgRootNode, nErrorStr)
        Catch ex As Exception
            nErrorStr = TextString.ErrorCfgFile & ex.Message
            Return False
        End Try
    End Function

#End Region

#Region "Save configuration to xml file"

    ''' <summary>
    ''' Wraps the generated XML in single quotes, so &lt;GA/&gt; becomes '&lt;GA/&gt;'; on failure
    ''' nConfigureStr is left untouched, and an exception returns False without setting nErrorStr.
    ''' </summary>
    Public Function GenerateCmdConfigureStr(ByRef nConfigureStr As String, ByRef nErrorStr As String) As Boolean
        Try
            Dim nConfgxmlDoc As XmlDocument = Me.GenerateConfigureXml(nErrorStr)
            If Not nConfgxmlDoc Is Nothing Then
                nConfigureStr = "'" & nConfgxmlDoc.OuterXml & "'"
                Return True

            Else

                Return False
            End If

        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The XML is generated before the existing file is deleted. If generation returns Nothing,
    ''' the old file stays. A failed delete is shown in a message box and nErrorStr is not set.
    ''' </summary>
    Public Function Save(nSettingFile As String, ByRef nErrorStr As String) As Boolean
        Try
            Dim nConfgxmlDoc As XmlDocument = Me.GenerateConfigureXml(nErrorStr)
            If Not nConfgxmlDoc Is Nothing AndAlso System.IO.File.Exists(nSettingFile) = True Then
                Try
                    System.IO.File.Delete(nSettingFile)
                Catch ex As Exception
                    MessageBox.Show(ex.Message)
                    Return False
                End Try
            End If

            If Not nConfgxmlDoc Is Nothing Then
                ' If saving throws after the delete above, the old file is already gone and
                ' nErrorStr receives the exception message.
                nConfgxmlDoc.Save(nSettingFile)
                Return True
            End If

            ' Reached when generation returned Nothing; nErrorStr holds whatever
            ' GenerateConfigureXml set.
            Return False
        Catch ex As Exception
            nErrorStr = ex.Message
            Return False
        End Try
    End Function

#End Region

    ''' <summary>
    ''' Protected, so only subclasses create instances.
    ''' </summary>
    Protected Sub New()

    End Sub

End Class
