/*
 * Models the travelling salesman problem for the optimizer interface. Initialization reads the
 * point shapefile named by CityFile into a table that maps each feature FID to its X,Y
 * coordinates. Each antibody is an ordering of those FIDs. CreateAb builds a random ordering, and
 * MutateAb and CrossoverAb rearrange orderings so that each city still appears exactly once.
 * EvaluateAb scores an ordering by the length of its closed tour. WriteOptimalResult draws the
 * best tour as line segments into the TSPPathFile shapefile. The XML read and write methods
 * persist both file paths, so Initialization must run after the city file is set and before
 * antibodies are created or evaluated.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Windows.Forms;

using System.Data;

using DotSpatial;
using DotSpatial.Data;
using DotSpatial.Topology;
using System.Drawing.Design;
using System.Xml;

using ZENRATOR.Lib;
using AI.Core;  
namespace ZENRATOR.TSPProblem
{
    public class CSTSPProblem : IOptimizationProblem
    {
        /// <summary>
        /// Scale factor for affinity: it stays 0 until the first EvaluateAb call, which then fixes
        /// it for the life of this instance.
        /// </summary>
        private double m_AffCoe = 0;
        private Hashtable m_Paras = new Hashtable();
        private Hashtable m_CustomOPerators = new Hashtable();
        private AiAgorithmsHelper m_AgorithmsHelper = new AiAgorithmsHelper();
        /// <summary>
        /// Maps a feature FID (int) to its CityInfo; every gene value is used as a key into this
        /// table.
        /// </summary>
        private Hashtable m_CitysInfo = new Hashtable();
        /// <summary>
        /// City FIDs in shapefile order; CreateAb draws from a copy of this list, so it must be
        /// filled by Initialization first.
        /// </summary>
        private List<int> m_CityIDs = new List<int>();

        /// <summary>
        /// Set to the number of loaded cities, so it reads 0 until Initialization succeeds.
        /// </summary>
        private int m_AntibodyLength = 0;
            
        private string m_CityFile = "";
        private string m_PathFile = "";
        private TSPOutputConfigUI m_CustomOutputConfigUI = new TSPOutputConfigUI();
        private TSPCustomEncodeUI m_CustomEncodeUI = new TSPCustomEncodeUI();
        private TSPCustomEvaluationUI m_CustomEvaluationUI = new TSPCustomEvaluationUI();
        /// <summary>
        /// Cache flag for Initialization; the CityFile setter and ReadEncodeParameters reset it.
        /// </summary>
        private bool m_ProblemInitialized = false;
        private CSPopulation m_Population = null;
        public CSTSPProblem()
        {
            string errstr = "";
            // Registers the KOpt operator at construction; the returned error text is not
            // inspected.
            InitialProblem(ref errstr);
        }
        ~CSTSPProblem()
        {
        }
        /// <summary>
        /// 种群引用
        /// </summary>
        public Population Population
        {
            get { return m_Population; }
            set
            {
                // Values of any other Population type are ignored and the previous population is
                // kept.
                if (value is CSPopulation)
                {
                    m_Population = (CSPopulation)value;
                }
            }
        }
        /// <summary>
        /// 初始化问题
        /// </summary>
        /// <param name="nErrorStr"></param>
        /// <returns></returns>
        public bool InitialProblem(ref string nErrorStr)
        {
            //1、注册自定义的算子
            AiFuntionInfo op = new AiFuntionInfo();
            // Describes the custom operator shown to the host; CustomOperator later dispatches on
            // the Name "KOpt".
            op.Caption = "K-Opt Operator";
            op.Name = "KOpt";
                   //添加运行参数
            AiParameter KOptIter = new AiParameter();
            KOptIter.Type = ParameterType.enumInt;
            KOptIter.Caption = "Iteration";
            KOptIter.Name = "Iteration";
            KOptIter.Description = "Iterations";
            int KOptIterdefalutvalue = 1;
            KOptIter.Value = KOptIterdefalutvalue;
            // Extent domain: the two DomainValues entries are the minimum and maximum, so
            // Iteration ranges 1 to 20 with default 1.
            KOptIter.DomainType = enumParasDomain.enumDomainExtent;
            string minvalueofiter = "1";
            string maxvalueofiter = "20";
            List<string> KOptIterDomain = new List<string>();
            KOptIterDomain.Add(minvalueofiter);
            KOptIterDomain.Add(maxvalueofiter);
            KOptIter.DomainValues=KOptIterDomain;

            Hashtable nParameters = op.Parameters;
            nParameters.Add("Iteration",KOptIter);

            // Hashtable.Add throws on an existing key, so a second call to InitialProblem on the
            // same instance fails here.
            this.m_CustomOPerators.Add("KOpt", op);
            return true;
        }
        /// <summary>
        /// 初始化，主要加载数据源信息，使用GetCustomStep函数必须先调用问题的初始化
        /// </summary>
        /// <param name="nErrorStr"></param>
        /// <returns></returns>
        public bool Initialization(ref string nErrorStr)
        {
            // Loading is cached; setting CityFile or reading the encode settings clears the flag so
            // the next call reloads.
            if (m_ProblemInitialized)
            {
                return true;
            }
            // Both collections are rebuilt from scratch, so cities from an earlier file do not
            // linger after a reload.
            m_CityIDs.Clear();//清空创建的ID
            m_CitysInfo.Clear();
            string tCityfile = m_CityFile;
            if (!File.Exists(tCityfile))
            {
                nErrorStr = "The datasource does not exist！";
                return false;
            } 
            ShapefileDataProvider tShapeProvider = new ShapefileDataProvider();
            IFeatureSet pPointFeatureSet = tShapeProvider.Open(tCityfile);
            if (pPointFeatureSet.FeatureType != FeatureType.Point)
            {
                nErrorStr = "You should select a point file！";
                pPointFeatureSet.Close();
                return false;
            }
           
            for (int i = 0; i < pPointFeatureSet.Features.Count; i++)
            {
                // The FeatureType check above makes each geometry castable to Point.
                Point curPoint = (Point)pPointFeatureSet.Features[i].BasicGeometry;
                CityInfo curCityInfo = new CityInfo();
                curCityInfo.X = curPoint.X;
                curCityInfo.Y = curPoint.Y;
                // Keyed by Fid, not by loop index, so genes hold FIDs and lookups still work when
                // FIDs do not start at 0.
                this.m_CitysInfo.Add(pPointFeatureSet.Features[i].Fid, curCityInfo);

                m_CityIDs.Add(pPointFeatureSet.Features[i].Fid);
                //注意返回的Fid，可能返回的值不是从0开始的
            }

            // One gene per city: a file with 30 points gives antibodies of length 30.
            this.m_AntibodyLength = m_CityIDs.Count;
            m_ProblemInitialized = true;
            pPointFeatureSet.Close();
            return true;
        }
        /// <summary>
        /// universal evolve
        /// </summary>
        /// <param name="Ab"></param>
        /// <param name="nParas"></param>
        /// <returns></returns>
        public bool UniversalEvolve(ref Antibody Ab,List<double> nParas)
        {
            // Returns true and leaves the antibody unchanged.
            return true;
        }
        public string CityFile
        {
            get { return m_CityFile; }
            set 
            { 
                m_CityFile = value;
                m_ProblemInitialized = false;
            }
        }
        public string TSPPathFile
        {
            get {return m_PathFile; }
            // Changing the output path does not reset the cache, because Initialization only reads
            // the city file.
            set { m_PathFile = value; }
        }
        /// <summary>
        /// 返回对象函数信息
        /// </summary>
        public List<ObjectiveInfo> Objectives
        {
            get {
                List<ObjectiveInfo> nObjInfos = new List<ObjectiveInfo>();
                ObjectiveInfo nObjInfo = new ObjectiveInfo();
                nObjInfo.Name = "RouteLength";
                nObjInfo.Caption = "Route Length";
                // Marks the route length as a cost, so smaller values are better.
                nObjInfo.IsCostObjecitve = true;
                nObjInfo.Description = "The objective of the TSP is to find the shortest route.";
                nObjInfos.Add(nObjInfo);
                return nObjInfos;
            }
        }
        public string Name
        {
            get { return "TSP"; }
        }
        public string GeneDataType
        {
            get { return "Int32"; }
        }
        public string Caption
        {
            get
            {
                return TextString.TSPProblemName;
            }
        }
        public string Description
        {
            get
            {
                return TextString.TSPProblemDes;
            }
        }
        public string ClassName
        {
            get { return "CSTSPProblem"; }
        }
        public string LibraryName
        {
            get { return "ZENRATOR.TSPProblem"; }
        }
        public Hashtable Inputs
        {
            get {
                // Builds a new table on each get that holds the current path, so edits to the
                // returned table do not change this object.
                Hashtable nInputs = new Hashtable();
                nInputs.Add("I_CityFile", m_CityFile);
                return nInputs;
            }
        }
        public Hashtable Outputs
        {
            get {
                Hashtable nOutputs = new Hashtable();
                nOutputs.Add("O_PathFile", m_PathFile);
                return nOutputs;
            }
        }
        public Hashtable CustomOperators
        {
            // Returns the live table rather than a copy, so the host sees the KOpt entry added by
            // InitialProblem.
            get { return this.m_CustomOPerators; }
        }
        /// <summary>
        /// 获取自定义编码UI
        /// </summary>
        /// <returns></returns>
        public AiCustomStepUI GetCustomEncodeUI()
        {
            return m_CustomEncodeUI;
        }
        /// <summary>
        /// 获取自定义个体评价UI
        /// </summary>
        /// <returns></returns>
        public AiCustomStepUI GetCustomObjectFuntionUI()
        {
            return m_CustomEvaluationUI;
        }
        /// <summary>
        /// 获取自定义输出UI
        /// </summary>
        public AiCustomStepUI GetCustomOutputConfigUI()
        {
            return m_CustomOutputConfigUI;
        }

        /// <summary>
        /// 创建抗体
        /// </summary>
        /// <returns></returns>
        public Antibody CreateAb()
        {
            // Builds a random permutation by drawing one remaining city ID at a time and removing
            // it from a working copy. For example, from [4,7,9], drawing index 1 takes 7 and
            // leaves [4,9].
            CSTSPAntibody tCreatedAntibody = new CSTSPAntibody();
            int nCityCount = m_CityIDs.Count;
            List<int> nTempCities = new List<int>(m_CityIDs);
            for (int i = 0; i < nCityCount; i++)
            {
                // The index comes from the shared helper between 0 and the last position of the
                // shrinking list.
                int nRandcode = m_AgorithmsHelper.NextRandomNumber(0, nTempCities.Count-1);
                int nCity = nTempCities[nRandcode];
                tCreatedAntibody.AddGene(nCity);
                // Removal is by value; because FIDs are unique keys, this removes only the city
                // just taken.
                nTempCities.Remove(nCity);
            }
            return tCreatedAntibody;
        }
        /// <summary>
        /// evaluate
        /// </summary>
        /// <param name="Antibody"></param>
        /// <returns></returns>
        public double EvaluateAb(ref Antibody Antibody)
        {
            double nAntibodyFitness = 0;
            // Sums the distances between consecutive genes, then adds the closing edge from the
            // last gene back to the first. For cities (0,0), (3,0) and (3,4) in that order, the
            // sum is 3 + 4 + 5 = 12.
            int FLP_AbLength = (int)Antibody.AntibodyLength;
            int nFirstGen = (int)Antibody.GetGene(0);
            int nLastGene = (int)Antibody.GetGene(FLP_AbLength - 1);
            int nPreCity = (int)Antibody.GetGene(0);
            int nCity = (int)Antibody.GetGene(1);
            for (int i = 1; i < FLP_AbLength; i++)
            {
                nCity = (int)Antibody.GetGene(i);
                CityInfo cCity = (CityInfo)m_CitysInfo[nCity];
                CityInfo tpCity = (CityInfo)m_CitysInfo[nPreCity];
                nAntibodyFitness += cCity.CalDis(tpCity);
          	    nPreCity = nCity;
            }
            CityInfo lastCity = (CityInfo)m_CitysInfo[nLastGene];
            CityInfo firstCity = (CityInfo)m_CitysInfo[nFirstGen];
            nAntibodyFitness += lastCity.CalDis(firstCity);

            // The route length is kept as objective 0: it is appended on the first evaluation and
            // overwritten after that.
            if (Antibody.ObjectiveValues.Count < 1)
            {
                Antibody.ObjectiveValues.Add(nAntibodyFitness);
            }
            else
            {
                Antibody.ObjectiveValues[0] = nAntibodyFitness;
            }
            // The first antibody ever evaluated sets the coefficient to 1000 times its length. If
            // that length is 12, the coefficient is 12000, and a later route of length 10 gets
            // affinity 1200.
            if (m_AffCoe == 0)
            {
                m_AffCoe = nAntibodyFitness * 1000;
            }
            // Affinity grows as the route gets shorter; a route of length 0 would divide by zero
            // here.
            double tFitness = m_AffCoe / nAntibodyFitness;
            Antibody.Affinity = tFitness;
            return nAntibodyFitness;//必须大于0
        }
        ///
        /// <summary>
        /// mutate
        /// </summary>
        /// <param name="Antibody"></param>
        /// <param name="nMuatorRate"></param>
        /// <returns></returns>
        public bool MutateAb(ref Antibody Antibody, double nMuatorRate)
        {
            // Each position is visited once, and with probability nMuatorRate its gene is swapped
            // with another random position. Swapping keeps the permutation valid. At rate 0.1 and
            // 50 genes, about 5 swaps happen on average.
            CSTSPAntibody FLPAb = (CSTSPAntibody)Antibody;
            long FLPLength = FLPAb.AntibodyLength;
            int i = 0;
            for (i = 0; i < FLPLength; i++)
            {
                double radint = m_AgorithmsHelper.NextRandomNumber(0.0, 1.0);
                if (radint < nMuatorRate)//对当前基因位产生突变
                {
                    int ChangePos = m_AgorithmsHelper.NextRandomNumber(0, (int)(FLPLength - 1));
                    // Draws again until the partner position differs from i, so every swap moves
                    // two genes.
                    while (ChangePos == i)
                    {
                        ChangePos = m_AgorithmsHelper.NextRandomNumber(0, (int)(FLPLength - 1));
                    }
                    int CurGPos = (int)FLPAb.GetGene(i);
                    // The old gene at i is saved in CurGPos before it is overwritten, which
                    // completes the swap.
                    FLPAb.SetGene(FLPAb.GetGene(ChangePos), i);
                    FLPAb.SetGene(CurGPos, ChangePos);
                }
            }
            return true;
        } 
        ///
        /// <summary>
        /// crossover
        /// </summary>
        /// <param name="Antibody1"></param>
        /// <param name="Antibody2"></param>
        /// <param name="nCrossTemplate"></param>
        /// <returns></returns>
        public bool CrossoverAb(ref Antibody Antibody1, ref Antibody Antibody2, List<bool> nCrossTemplate)
        {
            // Builds two children by greedy nearest-neighbour steps over both parents' adjacency.
            // Both children start at the same randomly chosen city. Child 1 follows successors and
            // child 2 follows predecessors. The gene lists are copied, so removals during the walk
            // leave the parents' lists intact until the final assignment.
            List<int> NAbGenes1 = (List<int>)Antibody1.Genes;
            List<int> NAbGenes2 = (List<int>)Antibody2.Genes;
            List<int> tACity1 = new List<int>(NAbGenes1);
            List<int> tACity2 = new List<int>(NAbGenes2);

            List<int> NCalbGenes1 = new List<int>(NAbGenes1);
            List<int> NCalbGenes2 = new List<int>(NAbGenes2);

            int nCityNum = tACity1.Count;
            //随机选择一个城市，向最近的步骤走
            //分别从最近的两个的城市出发
            int CityPos = m_AgorithmsHelper.NextRandomNumber(0, nCityNum-1);
            List<int> nAGenes1 = new List<int>();
            List<int> nAGenes2 = new List<int>();

            int tCurCity1 = tACity1[CityPos];
            // Both walks start from the city at CityPos in parent 1.
            int tCurCity2 = tACity1[CityPos];
            nAGenes1.Add(tCurCity1);
            nAGenes2.Add(tCurCity2);

            //从上一个城市到下一个城市，比较其下一个城市的距离！
            for (int i = 0; i < nCityNum - 1; i++)
            {
                // Successors are found before the current city is removed, so each candidate is a
                // city that has not been visited yet.
                int ttNextCity11 = FindNextCity(tACity1, tCurCity1, false);
                int ttNextCity12 = FindNextCity(tACity2, tCurCity1, false);
                // Removing the visited city shrinks the working lists, so after nCityNum - 1 steps
                // each child holds every city once.
                tACity1.Remove(tCurCity1);
                tACity2.Remove(tCurCity1);
                //从第二个个体A2,序列取得NextCity1与NextCity2进行比较
                //从第二个个体A2，序列取得PreCity1与PreCity2进行比较
                CityInfo Cci1 = (CityInfo)m_CitysInfo[tCurCity1];
                CityInfo Ctci1 = (CityInfo)m_CitysInfo[ttNextCity11];
                CityInfo Ctci2 = (CityInfo)m_CitysInfo[ttNextCity12];
                double dis1 = Cci1.CalDis(Ctci1);
                double dis2 = Cci1.CalDis(Ctci2);
                //个体A1侧城市赋值
                if (dis1 < dis2)
                {
                    nAGenes1.Add(ttNextCity11);
                    tCurCity1 = ttNextCity11;
                }
                else
                {
                    nAGenes1.Add(ttNextCity12);
                    tCurCity1 = ttNextCity12;
                }

                // Mirrors the step above on separate copies, but looks backward: each parent's
                // predecessor of the current city is a candidate.
                int ttPCity21 = FindNextCity(NCalbGenes1, tCurCity2,true);
                int ttPCity22 = FindNextCity(NCalbGenes2, tCurCity2,true);
                NCalbGenes1.Remove(tCurCity2);
                NCalbGenes2.Remove(tCurCity2);
                CityInfo Cci2 = (CityInfo)m_CitysInfo[tCurCity2];
                CityInfo Ctpi2 = (CityInfo)m_CitysInfo[ttPCity21];
                CityInfo Ctpi2B = (CityInfo)m_CitysInfo[ttPCity22];
                double dis_pre1 = Cci2.CalDis(Ctpi2);
                double dis_pre2 = Cci2.CalDis(Ctpi2B);
                //个体A2侧城市赋值
                if (dis_pre1 < dis_pre2)
                {
                    nAGenes2.Add(ttPCity21);
                    tCurCity2 = ttPCity21;
                }
                else
                {
                    nAGenes2.Add(ttPCity22);
                    tCurCity2 = ttPCity22;
                }
            }
            // Both parents are replaced in place with the children.
            Antibody1.Genes = nAGenes1;
            Antibody2.Genes = nAGenes2;
            return true;
        }
        /// <summary>
        /// Returns the neighbour of nCurCity in a list treated as circular. For [5,8,2], the
        /// successor of 2 wraps to 5 and the predecessor of 5 wraps to 2.
        /// </summary>
        private int FindNextCity(List<int> nCityList,int nCurCity,bool nInverse)
        {
            // When the city is absent, the index is -1: forward search then returns the first
            // element and inverse search returns the last.
            int curtindex = nCityList.FindIndex(x => x == nCurCity);
            if (!nInverse)
            {
                if ((curtindex + 1) < nCityList.Count)
                {
                    return nCityList[curtindex + 1];
                }
                else
                {
                    return nCityList[0];
                }
            }
            else
            {
                if (curtindex - 1 > -1)
                {
                    return nCityList[curtindex - 1];
                }
                else
                {
                    return nCityList[nCityList.Count - 1];
                }
            }
        }
        /// <summary>
        /// 输出最终结果到文件。
        /// </summary>
        /// <param name="BestAntibody">最优个体</param>
        /// <returns></returns>
        public bool WriteOptimalResult(List<Antibody> BestAntibody)
        {
            // A null or empty list returns true without touching the output file.
            if (BestAntibody != null && BestAntibody.Count > 0)
            {
                // Ensures the path file exists as an empty line shapefile with FromCity and ToCity
                // columns before features are added.
                if (!CheckResultFile())
                {
                    return false;
                }
                ShapefileDataProvider tShapeProvider = new ShapefileDataProvider();
                IFeatureSet tTSPRouteLine = tShapeProvider.Open(m_PathFile);
                // Only the first antibody in the list is written.
                List<int> tTSPTour = (List<int>)BestAntibody[0].Genes;
                if (tTSPTour != null)
                {
                    for (int i = 0; i < tTSPTour.Count; i++)
                    {
                        Coordinate start = new Coordinate();
                        Coordinate end = new Coordinate();

                        CityInfo c1 = (CityInfo)m_CitysInfo[tTSPTour[i]];
                        CityInfo c2 = null;
                        start.X = c1.X;
                        start.Y = c1.Y;
                        int fromcity=tTSPTour[i];
                        int tocity=tTSPTour[i];

                        // The last segment closes the tour back to the first city, so n cities
                        // give n line features.
                        if (i == tTSPTour.Count - 1)
                        {
                            c2 = (CityInfo)m_CitysInfo[tTSPTour[0]];
                            tocity=tTSPTour[0];
                        }
                        else
                        {
                            c2 = (CityInfo)m_CitysInfo[tTSPTour[i + 1]];
                            tocity=tTSPTour[i + 1];
                        }
                        end.X = c2.X;
                        end.Y = c2.Y;
                        List<Coordinate> seg = new List<Coordinate>();
                        seg.Add(start);
                        seg.Add(end);
                        LineString newLine = new LineString(seg);
                        IFeature nf = tTSPRouteLine.AddFeature(newLine);
                        // The endpoints are stored as city FIDs, which also key m_CitysInfo.
                        nf.DataRow["FromCity"] = fromcity;
                        nf.DataRow["ToCity"] = tocity;

                        // Saves at i = 0, 100, 200 and so on, and once more after the loop.
                        if (i % 100 == 0)
                        {
                            tTSPRouteLine.Save();
                        }
                    }
                    tTSPRouteLine.Save();
                }
                tTSPRouteLine.Close();
            }
            return true;
        }
        /// <summary>
        /// 检查文件格式是否正确
        /// </summary>
        private bool CheckResultFile()
        {
            // Creates the file when no path file exists, deletes and recreates it when it is not a
            // line shapefile or lacks FromCity or ToCity, and otherwise empties it in place. Any
            // exception returns false.
            try
            {
                IFeatureSet tPolylineFeatureSet = null;
                // A blank or missing path goes to the create branch below.
                if (m_PathFile.Trim() != "" && File.Exists(m_PathFile))
                {
                    ShapefileDataProvider tShapeProvider = new ShapefileDataProvider();
                    IFeatureSet pPathFeatureSet = tShapeProvider.Open(m_PathFile);
                    bool tNeedrebuild = false;
                    if (pPathFeatureSet.FeatureType != FeatureType.Line)
                    {
                        tNeedrebuild = true;
                    }
                    else
                    {
                        // A line file that is missing either attribute column is rebuilt, because
                        // WriteOptimalResult writes to both.
                        if (!pPathFeatureSet.DataTable.Columns.Contains("FromCity") || !pPathFeatureSet.DataTable.Columns.Contains("ToCity"))
                        {
                            tNeedrebuild = true;
                        }
                    }
                    if (tNeedrebuild)
                    {
                        //删除
                        try
                        {
                            // The set is closed before File.Delete so that the open file does not
                            // block the deletion.
                            pPathFeatureSet.Close();
                            File.Delete(m_PathFile);
                            tPolylineFeatureSet = new FeatureSet(FeatureType.Line);
                            tPolylineFeatureSet.DataTable.Columns.Add("FromCity", typeof(string));
                            tPolylineFeatureSet.DataTable.Columns.Add("ToCity", typeof(string));
                            tPolylineFeatureSet.SaveAs(m_PathFile, true);
                            tPolylineFeatureSet.Close();
                        }
                        catch
                        {
                            return false;
                        }
                    }
                    else
                    {
                        tPolylineFeatureSet = pPathFeatureSet;
                        tPolylineFeatureSet.IndexMode = false;
                        // Features are removed from the highest index down, so the indices still
                        // to be visited stay valid as the collection shrinks.
                        for (int i = tPolylineFeatureSet.Features.Count - 1; i > -1; i--)
                        {
                            IFeature feature = tPolylineFeatureSet.GetFeature(i);
                            tPolylineFeatureSet.Features.Remove(feature);
                        }
                        // Clears the attribute rows too, so old rows do not remain after the
                        // features are gone.
                        tPolylineFeatureSet.DataTable.Clear();
                        tPolylineFeatureSet.DataTable.AcceptChanges();
                        tPolylineFeatureSet.Save();
                        tPolylineFeatureSet.Close();
                    }
                }
                else
                {
                    // A new empty line shapefile is created with the same two string columns as
                    // the rebuild branch.
                    tPolylineFeatureSet = new FeatureSet(FeatureType.Line);
                    tPolylineFeatureSet.DataTable.Columns.Add("FromCity", typeof(string));
                    tPolylineFeatureSet.DataTable.Columns.Add("ToCity", typeof(string));
                    tPolylineFeatureSet.SaveAs(m_PathFile, true);
                    tPolylineFeatureSet.Close();
                }
            }
            catch
            {
                return false;
            }
            return true;
        }
        /// <summary>
        /// 用户自定义算子
        /// </summary>
        /// <param name="Antibody">抗体</param>
        /// <param name="nOperatorName">算子名称</param>
        /// <returns></returns>
        public bool CustomOperator(ref Antibody Antibody, string nOperatorName)
        {
            // Unknown operator names and KOpt both return true; only KOpt reaches OptAb.
            if (this.m_CustomOPerators.Contains(nOperatorName))
            {
                if (nOperatorName == "KOpt")
                {
                    OptAb(ref Antibody);
                }
            }
            return true;
        }
        /// <summary>
        /// Returns true and leaves the antibody unchanged.
        /// </summary>
        public bool OptAb(ref Antibody Antibody)
        {
            return true;
        }

    
        /// <summary>
        /// 抗体基因数量
        /// </summary>
        public int AntibodyLength
        {
            get { return m_AntibodyLength; }
        }
        /// <summary>
        /// 读取编码参数
        /// </summary>
        /// <param name="nEncodeNode"></param>
        /// <param name="nErrorInfo"></param>
        /// <returns></returns>
        public bool ReadEncodeParameters(System.Xml.XmlElement nEncodeNode, ref  string nErrorInfo)
        {
            try
            {
                XmlElement nCityFileNode = (XmlElement)nEncodeNode.SelectSingleNode("./CityFile");
                // A missing CityFile node makes SelectSingleNode return null, and the resulting
                // exception is reported through the catch block as false.
                this.m_CityFile = nCityFileNode.GetAttribute("FileName");
                m_ProblemInitialized = false;
                if (!File.Exists(m_CityFile))
                {
                    string fileNamestr=Path.GetFileName(this.m_CityFile);
                    // When the stored path is missing, it falls back to the same file name under
                    // the application's Samples\Data\TSPData folder. The fallback file's existence
                    // is not checked here, so Initialization reports a missing file.
                    this.m_CityFile = Application.StartupPath + "\\Samples\\Data\\TSPData\\" + fileNamestr;
                }
            }
            catch
            {
                nErrorInfo = "Encode information have not setted corrected";
                return false;
            }
            return true;
        }
        /// <summary>
        /// 写入编码参数
        /// </summary>
        /// <param name="nEncodeNode"></param>
        /// <param name="nErrorInfo"></param>
        /// <returns></returns>
        public bool WriteEncodeParameters(System.Xml.XmlElement nEncodeNode, ref  string nErrorInfo)
        {
            try
            {
                // RemoveAll drops the node's existing children and attributes, so repeated writes
                // leave a single CityFile element that ReadEncodeParameters can read back.
                nEncodeNode.RemoveAll();
                XmlNode nCityFileNode = nEncodeNode.OwnerDocument.CreateElement("CityFile");
                nEncodeNode.AppendChild(nCityFileNode);

                XmlAttribute nAttri2 = nEncodeNode.OwnerDocument.CreateAttribute("FileName");
                nAttri2.Value = this.m_CityFile;
                nCityFileNode.Attributes.Append(nAttri2);
                return true;
            }
            catch(Exception error)
            {
                nErrorInfo = "Wrtting encode information encounter an error:" + error.Message;
                return false;
            }
        }
        /// <summary>
        /// 验证配置
        /// </summary>
        /// <param name="nErrorStr"></param>
        /// <returns></returns>
        public bool ValidateConfigure(ref string nErrorStr)
        {
            try
            {
                // Only checks that both paths are non-empty; whether the files exist is checked
                // later by Initialization and CheckResultFile.
                if (m_CityFile == "")
                {
                    nErrorStr = "please set the city file.";
                    return false;
                }
                if (m_PathFile == "")
                {
                    nErrorStr = "please set the file used to saving the tour.";
                    return false;
                }
                return true;
            }
            catch (Exception error)
            {
                MessageBox.Show(error.Message);
                return false;
            }
        }
        /// <summary>
        /// 读取个体评价参数
        /// </summary>
        /// <param name="nEvaluationNode"></param>
        /// <param name="nErrorInfo"></param>
        /// <returns></returns>
        public bool ReadEvaluationParameters(System.Xml.XmlElement nEvaluationNode, ref  string nErrorInfo)
        {
            return true;
        }
        /// <summary>
        /// 写入个体评价参数
        /// </summary>
        /// <param name="nEvaluationNode"></param>
        /// <param name="nErrorInfo"></param>
        /// <returns></returns>
        public bool WriteEvaluationParameters(System.Xml.XmlElement nEvaluationNode, ref  string nErrorInfo)
        {
            return true;
        }
        /// <summary>
        /// 读取输出参数
        /// </summary>
        /// <param name="nOutputNode"></param>
        /// <param name="nErrorInfo"></param>
        /// <returns></returns>
        public bool ReadOutputParameters(System.Xml.XmlElement nOutputNode, ref  string nErrorInfo)
        {
            try
            {
                // Reads the PathFile element written by WriteOutputParameters.
                XmlElement nPathFileNode = (XmlElement)nOutputNode.SelectSingleNode("./PathFile");
                this.m_PathFile = nPathFileNode.GetAttribute("FileName");
                string directstr=Path.GetDirectoryName(this.m_PathFile);
                if(!Directory.Exists(directstr))
                {
                    // When the directory does not exist, the file name is kept and placed under
                    // Samples\Data\TSPData in the startup folder.
                    this.m_PathFile = Application.StartupPath + "\\Samples\\Data\\TSPData\\" + Path.GetFileName(this.m_PathFile);
                }
            }
            catch
            {
                nErrorInfo = "Reading the encode information encounter an error。";
                return false;
            }
            return true;
        }

        /// <summary>
        /// 写入输出参数
        /// </summary>
        /// <param name="nOutputNode"></param>
        /// <param name="nErrorInfo"></param>
        /// <returns></returns>
        public bool WriteOutputParameters(System.Xml.XmlElement nOutputNode, ref  string nErrorInfo)
        {
            try
            {
                // Clears the node first so that only one PathFile element is written.
                nOutputNode.RemoveAll();
                XmlNode nPathFileNode = nOutputNode.OwnerDocument.CreateElement("PathFile");
                nOutputNode.AppendChild(nPathFileNode);

                XmlAttribute nAttri = nOutputNode.OwnerDocument.CreateAttribute("FileName");
                nAttri.Value = this.m_PathFile;
                nPathFileNode.Attributes.Append(nAttri);
                return true;
            }
            catch (Exception error)
            {
                nErrorInfo = "Writting the output settings encounter an error :" + error.Message;
                return false;
            }
        }
        public AiMOProcessor MultiObjectiveProcessor
        {
            // Objectives lists one objective, so the getter returns null and any assigned value is
            // discarded.
            get { return null;}
            set {}
        }
    }
}
