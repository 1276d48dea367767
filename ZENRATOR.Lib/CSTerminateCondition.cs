/*
 * Decides after each generation whether an evolutionary search should stop, using three tests: the
 * generation limit (always on), an affinity limit and a stall test (each switched on by its own
 * flag). Terminate must be called once per generation, in order, because it keeps the affinity
 * history that the stall test reads.
 */
using System.Collections.Generic;
using AI.Core;

namespace ZENRATOR.Lib
{
  /// <summary>
  /// Termination condition
  /// </summary>
  public class CSTerminateCondition :
      AiTerminateCondition
  {

    string m_ConditionType = "1000";
    double m_MaxAff = 0.0;
    double m_DeltaAff = 0.0;
    int m_StagnationGeneration = 50;
    /// <summary>
    /// Affinity history, one entry per Terminate call since the last reset.
    /// </summary>
    List<double> m_AffValues = new List<double>();

    bool m_UseMaxAff = false;
    bool m_UseStagnate = false;

    public double MaxAffinity
    {
      get
      {
        return m_MaxAff;
      }
      set
      {
        m_MaxAff = value;
      }
    }

    /// <summary>
    /// Always true, matching Terminate, where the generation test has no switch.
    /// </summary>
    public bool UseMaxGeneration
    {
      get
      {
        return true;
      }
    }

    public int StallGeneration
    {
      get
      {
        return m_StagnationGeneration;
      }
      set
      {
        m_StagnationGeneration = value;
      }
    }

    public double AffinityTolerance
    {
      get
      {
        return m_DeltaAff;
      }
      set
      {
        m_DeltaAff = value;
      }
    }

    public bool UseAffinityLimit
    {
      get
      {
        return m_UseMaxAff;
      }
      set
      {
        m_UseMaxAff = value;
      }
    }

    public bool UseStallGeneration
    {
      get
      {
        return m_UseStagnate;
      }
      set
      {
        m_UseStagnate = value;
      }
    }

    public CSTerminateCondition()
    {
    }

    /// <summary>
    /// Destructor
    /// </summary>
    ~CSTerminateCondition()
    {
    }

    /// <summary>
    /// Test condition
    /// </summary>
    public override bool Terminate(int nCurGeneration,
        double nCurAff)
    {
      bool bTerminate = false;
      // A new run starts at generation 1 with an empty history.
      if (nCurGeneration <= 1)
      {
        m_AffValues.Clear();
      }
      // Appended before the stall test, so the current value is the last entry and the lookback
      // spans exactly StallGeneration steps.
      m_AffValues.Add(nCurAff);
      bool bGenTest = false;
      bool bMaxTest = false;
      bool bStagTest = false;
      // MaxGeneration is read from the base class.
      if (nCurGeneration >= MaxGeneration)
      {
        bGenTest = true;
      }

      // Equal affinity counts as reaching the limit.
      if (m_UseMaxAff && (nCurAff >= m_MaxAff))
      {
        bMaxTest = true;
      }

      // Stalled when the affinity rose by no more than the tolerance over the last
      // StallGeneration generations, e.g. from generation 1 to 51 by default.
      if (m_UseStagnate && (m_AffValues.Count > m_StagnationGeneration)
          && (nCurAff - m_AffValues[m_AffValues.Count - 1 - m_StagnationGeneration] <= m_DeltaAff))
      {
        bStagTest = true;
      }

      // Any one passing test is enough to stop.
      if (bGenTest || bMaxTest || bStagTest)
      {
        bTerminate = true;
      }

      return bTerminate;
    }
  }
}
