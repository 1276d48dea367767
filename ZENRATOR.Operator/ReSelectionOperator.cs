/*
 * Implements the reselection step as an IOperator. Execute merges the memory and new antibodies of
 * a CSPopulation, sorts them with AntibodyCompare and splits them back into the two lists. The
 * other members describe the operator to the host, and the one function entry it registers has no
 * parameters.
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
    /// Reselection for the clonal selection algorithm: the best of the evaluated new antibodies
    /// enter the memory pool, which keeps MemoryPopSize antibodies, best first. Memory antibodies
    /// pushed out go back among the new antibodies.
    /// </summary>
    public class ReSelectionOperator : IOperator
    {
        private Hashtable m_FunctionNames = new Hashtable();

        public ReSelectionOperator()
        {
            // Registering in the constructor makes Get_Parameters usable at once.
            InitialParameters();
        }

        public string Name
        {
            get { return "ReSelectionOperator"; }
        }

        public string Caption
        {
            get { return TextString.ReSelectionOperatorCaption; }
        }

        public string Description
        {
            get { return TextString.ReSelectionOperatorDes; }
        }

        public string Library
        {
            get { return "ZENRATOR.Operator"; }
        }

        public OperatorType OperatorType
        {
            get { return OperatorType.ReSelection; }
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

        /// <summary>
        /// nFunctionName is ignored.
        /// </summary>
        public Hashtable Get_Parameters(string nFunctionName)
        {
            // Every name gives the one function's (empty) table.
            return ((AiFuntionInfo)m_FunctionNames["DefaultReSelectionFunction"]).Parameters;
        }

        public bool Execute(Population nOperatePopulation, ref string nErrorStr, string nMethodName = "")
        {
            try
            {
                CSPopulation population = (CSPopulation)nOperatePopulation;
                // ToList builds a separate list, so both source lists can be cleared below without
                // losing antibodies.
                List<Antibody> pool = population.MemoryAntibodies.Concat(population.NewAntibodies).ToList();
                pool.Sort(new AntibodyCompare());
                population.MemoryAntibodies.Clear();
                // Take yields fewer items when the pool is small. Example: MemoryPopSize 10, 4
                // memory and 20 new gives 10 in memory and 14 back among the new.
                population.MemoryAntibodies.AddRange(pool.Take(population.MemoryPopSize));
                population.NewAntibodies.Clear();
                // Nothing is discarded; the two lists together keep every antibody.
                population.NewAntibodies.AddRange(pool.Skip(population.MemoryPopSize));
                return true;
            }
            catch (Exception ex)
            {
                // Any exception, such as a population that isn't a CSPopulation, becomes a false
                // return with its message.
                nErrorStr = ex.Message;
                return false;
            }
        }

        public void InitialParameters()
        {
            // Clearing first lets this run again without Hashtable.Add throwing on the duplicate
            // name.
            m_FunctionNames.Clear();
            AiFuntionInfo function = new AiFuntionInfo();
            function.Caption = TextString.DefaultFunction;
            function.Description = TextString.ReSelectionOperatorDes;
            function.Name = "DefaultReSelectionFunction";
            m_FunctionNames.Add(function.Name, function);
        }
    }
}
