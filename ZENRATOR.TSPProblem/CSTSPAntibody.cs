/*
 * Holds one candidate solution for a TSP immune algorithm as an ordered list of integer genes.
 * AddGene appends, SetGene overwrites an existing position, GetGene reads one, and Genes exposes
 * the whole list. Clone builds an independent copy of the genes, affinity, objective values and
 * generation. Print shows the genes in a message box.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using ZENRATOR.Lib;

using AI.Core;


namespace ZENRATOR.TSPProblem
{
    /// <summary>
    /// define the antibody for TSP problem
    /// </summary>
    [Serializable]
    public class CSTSPAntibody : Antibody
    {
        /// <summary>
        /// The genes in order; AntibodyLength is their count.
        /// </summary>
        private List<int> m_Data = new List<int>();

        /// <summary>
        /// Constructor
        /// </summary>
        public CSTSPAntibody()
            : base()
        {
        }      

        /// <summary>
        /// set/get the gene of this antibody
        /// </summary>
        public override object Genes
        {
            get
            {
                // Returns the live list, not a copy, so callers that modify it modify this
                // antibody.
                return m_Data;
            }
            set
            {
                // The cast throws unless value is a List<int>, and the list is stored by
                // reference.
                m_Data = (List<int>)value;
            }
        }

        /// <summary>
        /// Get the length of this antibody
        /// </summary>
        public override long AntibodyLength
        {
            get { return m_Data.Count; }
        }
        /// <summary>
        /// Clear all the gene
        /// </summary>
        public override void ClearGene()
        {
            m_Data.Clear();
        }

        /// <summary>
        /// Clone then antibody
        /// </summary>
        public override Antibody Clone()
        {
            CSTSPAntibody newAntibody = new CSTSPAntibody();
            newAntibody.Affinity = this.Affinity;
            // The objective values and the genes go into new lists, so later edits to the clone
            // leave this antibody unchanged; their elements are value types, so this one level of
            // copying is enough.
            newAntibody.ObjectiveValues = new List<double>(this.ObjectiveValues);
            newAntibody.Generation = this.Generation;
            List<int> GenesCopy = new List<int>((List<int>)this.Genes);
            newAntibody.Genes = GenesCopy;
            return newAntibody;
        }

        /// <summary>
        /// add then gene
        /// </summary>
        public override bool AddGene(object nGeneValue)
        {
            try
            {
                // Unboxing fails for anything but a boxed int, even a boxed long, and the catch
                // turns that into false.
                int geneValue = (int)nGeneValue;
                this.m_Data.Add(geneValue);
                return true;
            }
            catch 
            {
                return false;
            }
        }

        /// <summary>
        /// Set the gene 
        /// </summary>
        public override bool SetGene(object nGeneValue, int nPos)
        {
            try
            {
                int geneValue = (int)nGeneValue;
                // Only indices 0 to Count-1 are written, so SetGene never grows the list;
                // positions must first exist through AddGene.
                if (nPos > -1 && nPos < this.m_Data.Count)

                {
                    this.m_Data[nPos] = geneValue;
                    return true;
                }
                MessageBox.Show("OK");
                return false;
            }
            catch 
            {
                return false;
            }
        }

        /// <summary>
        /// Get the gene
        /// </summary>
        public override object GetGene(int nPos)
        {

            try
            {
                // Negative or too-large positions give null rather than throwing.
                if (nPos > -1 && nPos < m_Data.Count)
                {
                    return m_Data[nPos];
                }
                else
                {
                    return null;
                }
            }
            catch 
            {
                return false;
            }
        }

        /// <summary>
        /// Output the current antibody
        /// </summary>
        public override void Print()
        {
            string ss = "";
            for (int i = 0; i < m_Data.Count; i++)
            {
                // Each gene is followed by a dash, so genes 3, 1, 2 print as "3-1-2-".
                ss += m_Data[i].ToString() + "-";
            }
            MessageBox.Show(ss);
        }
    }
}
