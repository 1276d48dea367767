/*
 * Implements population regeneration as an IOperator. Execute merges the main antibodies with the
 * leftover new antibodies of a CSPopulation, keeps the first NonMemorySize in AntibodyCompare
 * order, then drops a ReplaceRatio share from the end of that list. The list is refilled with
 * antibodies created and evaluated by the problem. The kept ones are removed from NewAntibodies.
 * ReplaceRatio lives in the single function entry registered by InitialParameters and is read on
 * every Execute, so edits take effect at the next generation.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using AI.Core;
using ZENRATOR.Lib;

namespace ZENRATOR.Operator
{
    /// <summary>
    /// Population regeneration for the clonal selection algorithm: the ordinary pool takes the best
    /// of itself and the remaining new antibodies up to NonMemorySize, is filled up with new
    /// antibodies when short, and its worst share (ReplaceRatio) is replaced by new antibodies made
    /// and evaluated by the problem.
    /// </summary>
    public class RegenerationOperator : IOperator
    {
        private Hashtable m_FunctionNames = new Hashtable();

        public RegenerationOperator()
        {
            InitialParameters();
        }

        public string Name
        {
            get { return "RegenerationOperator"; }
        }

        public string Caption
        {
            get { return TextString.RegenerationOperatorCaption; }
        }

        public string Description
        {
            get { return TextString.RegenerationOperatorDes; }
        }

        public string Library
        {
            get { return "ZENRATOR.Operator"; }
        }

        public OperatorType OperatorType
        {
            get { return OperatorType.PopulationRegeneration; }
        }

        public Hashtable FunctionNames
        {
            get { return m_FunctionNames; }
        }

        public bool UseCustomAntibodyOperator
        {
            get { return false; }
        }

        public AiFuntionInfo CustomAntibodyOperator
        {
            get { return null; }
            set { }
        }

        public string AlgorithmIdentifier
        {
            get { return "AIS.ZENRATOR"; }
        }

        public Hashtable Get_Parameters(string nFunctionName)
        {
            // Every name gives the one function's table, so edits to it change what Execute reads.
            return ((AiFuntionInfo)m_FunctionNames["DefaultRegenerationFunction"]).Parameters;
        }

        public bool Execute(Population nOperatePopulation, ref string nErrorStr, string nMethodName = "")
        {
            try
            {
                CSPopulation population = (CSPopulation)nOperatePopulation;
                // Read fresh on each call; the method name argument has no effect on which table
                // is used.
                AiParameter ratio = (AiParameter)Get_Parameters(nMethodName)["ReplaceRatio"];
                int size = population.NonMemorySize;
                List<Antibody> antibodies = population.Antibodies;
                // A separate list, so clearing antibodies below keeps every candidate.
                List<Antibody> pool = antibodies.Concat(population.NewAntibodies).ToList();
                pool.Sort(new AntibodyCompare());
                antibodies.Clear();
                antibodies.AddRange(pool.Take(size));
                // Removes, by Equals, the new antibodies that were kept, so those not selected
                // stay behind.
                population.NewAntibodies.RemoveAll(ab => antibodies.Contains(ab));
                // Banker's rounding, as in CSPopulation: 0.1 of 85 replaces 8.
                int replace = Math.Min((int)Math.Round(Convert.ToDouble(ratio.Value.ToString()) * size), antibodies.Count);
                // Removes from the end, the last entries in AntibodyCompare order.
                antibodies.RemoveRange(antibodies.Count - replace, replace);
                // Fills both the replaced slots and any shortfall. Example: size 85 but only 60 in
                // the pool, ratio 0.1: round(8.5) = 8 removed, 52 left, 33 created.
                while (antibodies.Count < size)
                {
                    Antibody ab = population.ProblemInfo.CreateAb();
                    // Stops at once; antibodies that were already added stay in the list.
                    if (ab == null)
                    {
                        nErrorStr = TextString.ErrorCreateAntibody;
                        return false;
                    }
                    // New antibodies skip the evaluation step, so they are evaluated here before
                    // sorting.
                    population.ProblemInfo.EvaluateAb(ref ab);
                    antibodies.Add(ab);
                }
                // The final sort mixes the new antibodies in among the kept ones.
                antibodies.Sort(new AntibodyCompare());
                return true;
            }
            catch (Exception ex)
            {
                nErrorStr = ex.Message;
                return false;
            }
        }

        public void InitialParameters()
        {
            m_FunctionNames.Clear();
            AiFuntionInfo function = new AiFuntionInfo();
            function.Caption = TextString.DefaultFunction;
            function.Description = TextString.RegenerationOperatorDes;
            function.Name = "DefaultRegenerationFunction";
            AiParameter replaceRatio = new AiParameter();
            replaceRatio.Name = "ReplaceRatio";
            replaceRatio.Caption = TextString.ReplaceRatio;
            replaceRatio.Description = TextString.ReplaceRatioDes;
            // Default 0.1; the domain 0 to 1 is only described here.
            replaceRatio.Value = 0.1f;
            replaceRatio.Type = ParameterType.enumFloat;
            replaceRatio.DomainType = enumParasDomain.enumDomainExtent;
            replaceRatio.DomainValues = new List<string> { "0", "1" };
            function.Parameters.Add(replaceRatio.Name, replaceRatio);
            m_FunctionNames.Add(function.Name, function);
        }
    }
}
