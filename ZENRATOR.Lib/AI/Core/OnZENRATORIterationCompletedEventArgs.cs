/*
 * Carries the results of one finished generation, adding an affinity statistic, per-objective
 * statistics and a flag to the generation counters and population that the base arguments hold.
 * All values are set once in the constructor and exposed through getters only.
 */
using System.Collections.Generic;

namespace AI.Core
{
    public class OnZENRATORIterationCompletedEventArgs : OnIterationCompletedEventArgs
    {
        private DataStatisticResult _AffinityStatistics;
        private List<DataStatisticResult> _ObjectiveValueStatistics;
        private bool _CountObjectiveValues = false;

        /// <summary>
        /// The base constructor stores the generation counters and population; the three extra
        /// arguments are kept as given.
        /// </summary>
        public OnZENRATORIterationCompletedEventArgs(int nCurGeneration, int nMaxGeneration, Population nPopulation, DataStatisticResult nAffinityStatistics, List<DataStatisticResult> nObjectiveValueStatistics, bool nCountObjectiveValues)
            : base(nCurGeneration, nMaxGeneration, nPopulation)
        {
            _AffinityStatistics = nAffinityStatistics;
            _ObjectiveValueStatistics = nObjectiveValueStatistics;
            _CountObjectiveValues = nCountObjectiveValues;
        }

        public DataStatisticResult AffinityStatistics
        {
            get { return _AffinityStatistics; }
        }

        /// <summary>
        /// Returns the stored list itself, so any handler that changes it changes what every other
        /// handler sees.
        /// </summary>
        public List<DataStatisticResult> ObjectiveValueStatistics
        {
            get { return _ObjectiveValueStatistics; }
        }

        /// <summary>
        /// Passed through unchanged; nothing in this class reads it.
        /// </summary>
        public bool CountObjectiveValues
        {
            get { return _CountObjectiveValues; }
        }
    }
}
