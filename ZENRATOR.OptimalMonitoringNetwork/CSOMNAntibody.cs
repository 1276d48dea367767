/*
 * Holds one candidate solution of the monitoring network problem as a list of integer genes. The
 * Antibody overrides read, write, append and clear these genes with range and type checks. Clone
 * copies the genes, objective values, affinity and generation into a new instance.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using AI.Core;

namespace ZENRATOR.OptimalMonitoringNetwork
{
    /// <summary>
    /// The antibody of the monitoring network problem: the indexes of the chosen candidate stations.
    /// </summary>
    [Serializable]
    public class CSOMNAntibody : Antibody
    {
        /// <summary>
        /// The count of genes is the antibody length.
        /// </summary>
        private List<int> m_Data = new List<int>();

        public override object Genes
        {
            get { return m_Data; }
            // The setter stores the given list itself, not a copy; any other type throws
            // InvalidCastException.
            set { m_Data = (List<int>)value; }
        }

        public override long AntibodyLength
        {
            get { return m_Data.Count; }
        }

        public override void ClearGene()
        {
            m_Data.Clear();
        }

        public override Antibody Clone()
        {
            CSOMNAntibody newAntibody = new CSOMNAntibody();
            newAntibody.Affinity = this.Affinity;
            // Fresh lists keep later changes to the clone from reaching the original.
            newAntibody.ObjectiveValues = new List<double>(this.ObjectiveValues);
            newAntibody.Generation = this.Generation;
            newAntibody.Genes = new List<int>(m_Data);
            return newAntibody;
        }

        public override bool AddGene(object nGeneValue)
        {
            // Only a boxed int is accepted; a long or short is rejected.
            if (!(nGeneValue is int))
            {
                return false;
            }
            m_Data.Add((int)nGeneValue);
            return true;
        }

        /// <summary>Overwrites an existing position only.</summary>
        public override bool SetGene(object nGeneValue, int nPos)
        {
            if (!(nGeneValue is int) || nPos < 0 || nPos >= m_Data.Count)
            {
                return false;
            }
            m_Data[nPos] = (int)nGeneValue;
            return true;
        }

        public override object GetGene(int nPos)
        {
            // Out-of-range positions give null instead of an exception.
            if (nPos < 0 || nPos >= m_Data.Count)
            {
                return null;
            }
            return m_Data[nPos];
        }

        public override void Print()
        {
            // Example: genes 3, 7, 12 show as "3-7-12".
            MessageBox.Show(string.Join("-", m_Data));
        }
    }
}
