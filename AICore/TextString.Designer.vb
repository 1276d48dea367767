<Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
 Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
Friend Class TextString

    Private Shared resourceMan As Global.System.Resources.ResourceManager

    Private Shared resourceCulture As Global.System.Globalization.CultureInfo

    <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
    Friend Sub New()
        MyBase.New()
    End Sub

    '<summary>
    '  Returns the cached ResourceManager instance used by this class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
        Get
            If Object.ReferenceEquals(resourceMan, Nothing) Then
                Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("AI.Core.TextString", GetType(TextString).Assembly)
                resourceMan = temp
            End If
            Return resourceMan
        End Get
    End Property

    '<summary>
    '  Overrides the current thread's CurrentUICulture property for all
    '  resource lookups using this strongly typed resource class.
    '</summary>
    <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
    Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
        Get
            Return resourceCulture
        End Get
        Set(ByVal value As Global.System.Globalization.CultureInfo)
            resourceCulture = value
        End Set
    End Property

    Friend Shared ReadOnly Property Affinity() As String
        Get
            Return ResourceManager.GetString("Affinity", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AffinityFunction() As String
        Get
            Return ResourceManager.GetString("AffinityFunction", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AlgorithmCaption() As String
        Get
            Return ResourceManager.GetString("AlgorithmCaption", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AlgorithmDescription() As String
        Get
            Return ResourceManager.GetString("AlgorithmDescription", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AlgorithmName() As String
        Get
            Return ResourceManager.GetString("AlgorithmName", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AlgorithmSettings() As String
        Get
            Return ResourceManager.GetString("AlgorithmSettings", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ArtificialImmuneSystem() As String
        Get
            Return ResourceManager.GetString("ArtificialImmuneSystem", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property AskQuit() As String
        Get
            Return ResourceManager.GetString("AskQuit", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property BestAffinity() As String
        Get
            Return ResourceManager.GetString("BestAffinity", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property CfgLoadFaild() As String
        Get
            Return ResourceManager.GetString("CfgLoadFaild", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property CfgLoadSuccess() As String
        Get
            Return ResourceManager.GetString("CfgLoadSuccess", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property CfgSaveFaild() As String
        Get
            Return ResourceManager.GetString("CfgSaveFaild", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property CfgSaveSuccess() As String
        Get
            Return ResourceManager.GetString("CfgSaveSuccess", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ClonalSelectionAlgorithm() As String
        Get
            Return ResourceManager.GetString("ClonalSelectionAlgorithm", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ConfigureFile() As String
        Get
            Return ResourceManager.GetString("ConfigureFile", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ConvergenceCurve() As String
        Get
            Return ResourceManager.GetString("ConvergenceCurve", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property EncodeScheme() As String
        Get
            Return ResourceManager.GetString("EncodeScheme", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property [Error]() As String
        Get
            Return ResourceManager.GetString("Error", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrorCfgFile() As String
        Get
            Return ResourceManager.GetString("ErrorCfgFile", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrorFileExist() As String
        Get
            Return ResourceManager.GetString("ErrorFileExist", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrorInvalidateCfgFile() As String
        Get
            Return ResourceManager.GetString("ErrorInvalidateCfgFile", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrorInvalidateMOP() As String
        Get
            Return ResourceManager.GetString("ErrorInvalidateMOP", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrorInvalidateProblemPlugin() As String
        Get
            Return ResourceManager.GetString("ErrorInvalidateProblemPlugin", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrorNoSelectMOP() As String
        Get
            Return ResourceManager.GetString("ErrorNoSelectMOP", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrorNoSelectSOProblem() As String
        Get
            Return ResourceManager.GetString("ErrorNoSelectSOProblem", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrorNotSet() As String
        Get
            Return ResourceManager.GetString("ErrorNotSet", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrorNotSetAlgorithmSteps() As String
        Get
            Return ResourceManager.GetString("ErrorNotSetAlgorithmSteps", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrorNotSetCurve() As String
        Get
            Return ResourceManager.GetString("ErrorNotSetCurve", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrorNotSetOperators() As String
        Get
            Return ResourceManager.GetString("ErrorNotSetOperators", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrorOperatorNotExist() As String
        Get
            Return ResourceManager.GetString("ErrorOperatorNotExist", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrorOperatorPluginnotexist() As String
        Get
            Return ResourceManager.GetString("ErrorOperatorPluginnotexist", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrorToSmallPop() As String
        Get
            Return ResourceManager.GetString("ErrorToSmallPop", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrrorMOPNotExist() As String
        Get
            Return ResourceManager.GetString("ErrrorMOPNotExist", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ErrrorProblemPluginNotExist() As String
        Get
            Return ResourceManager.GetString("ErrrorProblemPluginNotExist", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property executefaild() As String
        Get
            Return ResourceManager.GetString("executefaild", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property executefinished() As String
        Get
            Return ResourceManager.GetString("executefinished", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property executing() As String
        Get
            Return ResourceManager.GetString("executing", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property FunctionParameters() As String
        Get
            Return ResourceManager.GetString("FunctionParameters", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property InitializationFaild() As String
        Get
            Return ResourceManager.GetString("InitializationFaild", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Initializing() As String
        Get
            Return ResourceManager.GetString("Initializing", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Iteration() As String
        Get
            Return ResourceManager.GetString("Iteration", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property LoadToolErr() As String
        Get
            Return ResourceManager.GetString("LoadToolErr", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property MeanAffinity() As String
        Get
            Return ResourceManager.GetString("MeanAffinity", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property ObjectiveValue() As String
        Get
            Return ResourceManager.GetString("ObjectiveValue", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property [Operator]() As String
        Get
            Return ResourceManager.GetString("Operator", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property OperatorParameters() As String
        Get
            Return ResourceManager.GetString("OperatorParameters", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property OutputSettings() As String
        Get
            Return ResourceManager.GetString("OutputSettings", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Parameter() As String
        Get
            Return ResourceManager.GetString("Parameter", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property PopAffinityStdDev() As String
        Get
            Return ResourceManager.GetString("PopAffinityStdDev", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property PopHighestAffinity() As String
        Get
            Return ResourceManager.GetString("PopHighestAffinity", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property PopHighestOjbValue() As String
        Get
            Return ResourceManager.GetString("PopHighestOjbValue", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property PopMeanAffinity() As String
        Get
            Return ResourceManager.GetString("PopMeanAffinity", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Population() As String
        Get
            Return ResourceManager.GetString("Population", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property PopulationInitializationDes() As String
        Get
            Return ResourceManager.GetString("PopulationInitializationDes", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Question() As String
        Get
            Return ResourceManager.GetString("Question", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property Readparamtersfaild() As String
        Get
            Return ResourceManager.GetString("Readparamtersfaild", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property SOProblem() As String
        Get
            Return ResourceManager.GetString("SOProblem", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property StoppingCriteria() As String
        Get
            Return ResourceManager.GetString("StoppingCriteria", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property StoppingCriteriaDes() As String
        Get
            Return ResourceManager.GetString("StoppingCriteriaDes", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property success() As String
        Get
            Return ResourceManager.GetString("success", resourceCulture)
        End Get
    End Property

    Friend Shared ReadOnly Property writeresultfaild() As String
        Get
            Return ResourceManager.GetString("writeresultfaild", resourceCulture)
        End Get
    End Property
End Class
