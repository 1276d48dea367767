/*
 * Sets up an integer-coded, single-objective optimization problem that chooses a number of sites
 * from a candidate point shapefile to add to an existing station network. The file paths and the
 * site count come from properties or from XML configuration, ValidateConfigure checks them, and
 * Initialization loads both shapefiles once. CreateAb, MutateAb and EvaluateAb depend on that
 * loaded state. Each antibody is a list of candidate feature indices, and it is scored by the mean
 * distance from every candidate to its nearest network point, turned into an affinity.
 * WriteOptimalResult copies the first given antibody's points into an output shapefile after
 * CheckResultFile has prepared that file.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using AI.Core;
using System.Xml;
using ZENRATOR.Lib;
using System.Data;
using System.IO;
using System.Windows.Forms;
using DotSpatial.Data;
using DotSpatial.Topology;

namespace ZENRATOR.OptimalMonitoringNetwork
{
    /// <summary>
    /// Holds both the configuration (three file paths and the new-station count) and the data
    /// loaded from those files, so a single instance carries a problem from setup to writing
    /// results.
    /// </summary>
    public class CSOMNProblem : IOptimizationProblem
    {
        #region 私有变量
        Hashtable m_Paras = new Hashtable();

        Hashtable m_CustomOPerators = new Hashtable();
        AiAgorithmsHelper m_AgorithmsHelper = new AiAgorithmsHelper();

        /// <summary>
        /// Sets the gene count of every antibody. It defaults to 2, is replaced by
        /// ReadEncodeParameters or NewStationCount, and must stay between 1 and one less than the
        /// candidate count to pass ValidateConfigure.
        /// </summary>
        int m_NewStationCount = 2; //编码长度，即待选点个数
        private OMNOutputConfigUI m_CustomOutputConfigUI = new OMNOutputConfigUI();
        private OMNCustomEncodeUI m_CustomEncodeUI = new OMNCustomEncodeUI();
        private OMNCustomEvaluationUI m_CustomEvaluationUI = new OMNCustomEvaluationUI();

        string m_CandidateStationFile = "";
        string m_ExistingStationFile = "";
        string m_OptimalLocationsFile = "";

        /// <summary>
        /// Candidates stay a feature set because genes index its Features list and results copy its
        /// geometry and Fid. Existing stations are reduced to plain coordinates because only their
        /// positions enter the distance sum.
        /// </summary>
        IFeatureSet m_CandidateStations = null;
        /// <summary>
        /// Cached by Initialization, it is the divisor in EvaluateAb and the upper bound of the
        /// random draw in MutateAb. It stays 0 until the files have loaded.
        /// </summary>
        int m_CandidateStationsCount = 0;
        List<Coordinate> m_ExistingStations = new List<Coordinate>();

        /// <summary>
        /// True once both shapefiles are loaded. While it is set, Initialization returns at once
        /// without reading anything.
        /// </summary>
        private bool m_ProblemInitialized = false;

        /// <summary>
        /// Affinity offset, where 0 means not fixed yet. The first successful evaluation sets it,
        /// and it then keeps that value for the life of the instance.
        /// </summary>
        double m_AffCoe = 0;
        #endregion

        /// <summary>
        /// 以下变量用来，以后可能用来计算初始点
        /// </summary>
        #region 杂项
        CSPopulation m_Population = null;

        /// <summary>
        /// Building the object loads no data, because InitialProblem returns true at once.
        /// Initialization must run before CreateAb or EvaluateAb produce anything.
        /// </summary>
        public CSOMNProblem()
        {
            string tErrorStr = "";
            InitialProblem(ref tErrorStr);
        }
        ~CSOMNProblem()
        {

        }
        #endregion

        #region IOptimizationProblem 成员
        #region 实现iOptimizeationProblem的属性值和方法

        public Population Population
        {
            get { return m_Population; }
            // A value that is not a CSPopulation is ignored, and the previous population stays in
            // place.
            set { if (value is CSPopulation)m_Population = (CSPopulation)value; }
        }

        /// <summary>
        /// 初始化问题，但不包括初始化个体
        /// </summary>
        /// <param name="nErrorStr"></param>
        /// <returns></returns>
        public bool InitialProblem(ref string nErrorStr)
        {            
            return true;
        }

        /// <summary>
        /// 初始化问题，包括加载数据,设置编码
        /// </summary>
        /// <param name="nErrorStr"></param>
        /// <returns></returns>
        public bool Initialization(ref string nErrorStr)
        {
            try
            {
                // Repeated calls cost nothing until a path setter or ReadEncodeParameters clears
                // the flag.
                if (m_ProblemInitialized) return true;

                // Both files must exist. If either is missing, nothing is loaded, the flag stays
                // false and the method reports failure.
                if (m_ExistingStationFile != null && m_ExistingStationFile != "" && File.Exists(m_ExistingStationFile) &&
                    m_CandidateStationFile != null && m_CandidateStationFile != "" && File.Exists(m_CandidateStationFile))
                {
                   //读入数据：候选点，已有点
                    ShapefileDataProvider nFileProvider = new ShapefileDataProvider();
                    m_CandidateStations = nFileProvider.Open(m_CandidateStationFile);
                    IFeatureSet nExiststations = nFileProvider.Open(m_ExistingStationFile);

                    m_ExistingStations.Clear();
                    for (int i = 0; i < nExiststations.Features.Count; i++)
                    {
                        // Each existing feature is cast to Point, so a file with other geometry
                        // throws here, and the catch passes the exception message back in
                        // nErrorStr.
                        Point nTempPoint = (Point)nExiststations.Features[i].BasicGeometry;
                        Coordinate nCoord = new Coordinate(nTempPoint.X,nTempPoint.Y);
                        m_ExistingStations.Add(nCoord);
                    }

                    // Cached here because EvaluateAb divides by this count and MutateAb draws
                    // indices from its range.
                    m_CandidateStationsCount = m_CandidateStations.Features.Count;
                    m_ProblemInitialized = true;
                }
                else
                {
                    nErrorStr = "File does not exist.";
                    return false;
                }

                return true;
            }
            catch (Exception ex)
            {
                nErrorStr = ex.Message;
                return false;
            }
        }

        /// <summary>
        /// 进化
        /// </summary>
        /// <param name="Ab"></param>
        /// <param name="nParas"></param>
        /// <returns></returns>
        public bool UniversalEvolve(ref Antibody Ab, List<double> nParas)
        {
           
            // Returns true and leaves the antibody unchanged.
            return true;
        }

        #region 问题数据文件

        /// <summary>
        /// 已有站点
        /// </summary>
        public string ExistingStationFile
        {
            get { return m_ExistingStationFile; }
            set
            {
                m_ExistingStationFile = value;               
                // Setting either file clears the loaded flag, which makes the next Initialization
                // reread both files.
                m_ProblemInitialized = false;
            }
        }

        /// <summary>
        /// 待选点
        /// </summary>
        public string CandidateStationFile
        {
            get { return m_CandidateStationFile; }
            set {
                 m_CandidateStationFile = value;                
                 m_ProblemInitialized = false;
            }
        }

        /// <summary>
        /// 最优监测点
        /// </summary>
        public string OptimalLocationsFile
        {
            get { return m_OptimalLocationsFile; }
            // Unlike the input paths, setting this leaves the loaded flag alone, because the
            // output file is only prepared when results are written.
            set { m_OptimalLocationsFile = value;}
        }
        #endregion

        #region 目标
        /// <summary>
        /// 目标的数量
        /// 1
        /// </summary>
        public List<ObjectiveInfo> Objectives
        {
            get
            {
                // A new list is built on every get. It describes one cost objective, so a smaller
                // mean distance counts as better.
                List<ObjectiveInfo> nreturnValue = new List<ObjectiveInfo>();
                ObjectiveInfo nNewObj = new ObjectiveInfo();
                nNewObj.Name = "MMSD";
                nNewObj.Caption = "Mean of the Shortest Distances";
                nNewObj.IsCostObjecitve = true;
                nNewObj.Description = "Minimization of the Mean of the Shortest Distances";
                nreturnValue.Add(nNewObj);
                return nreturnValue;
            }
        }

        #endregion

        #region 描述问题的属性

        /// <summary>
        /// 函数名
        /// </summary>
        public string Name
        {
            get { return "OptimalMonitoringNetwork"; }
        }

        /// <summary>
        /// 基因数据类型
        /// </summary>
        public string GeneDataType
        {
            get { return "Int32"; }
        }

        /// <summary>
        /// 问题的名字,用以显示给用户
        /// </summary>
        public string Caption
        {
            get { return TextString.OMNProblemName; }
        }

        /// <summary>
        /// 问题的描述
        /// </summary>
        public string Description
        {
            get { return TextString.OMNProblemDes; }
        }

        public string ClassName
        {
            get { return "CSOMNProblem"; }
        }

        public string LibraryName
        {
            get { return "ZENRATOR.OptimalMonitoringNetwork"; }
        }

        /// <summary>
        /// 输入的参数
        /// </summary>
        public Hashtable Inputs
        {
            get
            {
                // Returns a fresh snapshot whose keys match the XML element names, so editing the
                // table does not change the stored paths.
                Hashtable ReturnValue = new Hashtable();
                ReturnValue.Add("CandidateStationFile", m_CandidateStationFile);
                ReturnValue.Add("ExistingStationFile", m_ExistingStationFile);
                return ReturnValue;
            }
        }

        /// <summary>
        /// 输出的参数
        /// </summary>
        public Hashtable Outputs
        {
            get
            {
                Hashtable ReturnValue = new Hashtable();
                ReturnValue.Add("OptimalLocationsFile", m_OptimalLocationsFile);
                return ReturnValue;
            }
        }

        /// <summary>
        /// 用户定义的算子
        /// </summary>
        public Hashtable CustomOperators
        {
            get
            {
                return m_CustomOPerators;
            }
        }



        /// <summary>
        /// 创建算法的输入 5
        /// 基因编码的UI界面
        /// </summary>
        /// <returns></returns>
        public AiCustomStepUI GetCustomEncodeUI()
        {
            return m_CustomEncodeUI;
        }

        /// <summary>
        /// 创建算法的输入 6
        /// 评估函数的UI界面
        /// </summary>
        /// <returns></returns>
        public AiCustomStepUI GetCustomObjectFuntionUI()
        {
            return m_CustomEvaluationUI;
        }

        /// <summary>
        /// 创建算法的输入 7
        /// 输出参数的UI
        /// </summary>
        /// <returns></returns>
        public AiCustomStepUI GetCustomOutputConfigUI()
        {
            return m_CustomOutputConfigUI;
        }


        public AiMOProcessor MultiObjectiveProcessor
        {
            get
            {
                // There is no multi-objective processor: the getter returns null and any assigned
                // value is discarded.
                return null;
            }
            set
            {
                
            }
        }

        /// <summary>
        /// 产生一个新的个体
        /// </summary>
        /// <returns></returns>
        public Antibody CreateAb()
        {
            // Returns null until Initialization has loaded the candidate set.
            if (m_CandidateStations != null)
            {
                CSOMNAntibody nAB = new CSOMNAntibody();
                for (int i = 0; i < m_NewStationCount; i++)
                {
                    // Indices are drawn independently, so a new antibody may hold the same
                    // candidate more than once. Repeats are only avoided when MutateAb replaces a
                    // gene.
                    int nStationID = m_AgorithmsHelper.NextRandomNumber(0, m_CandidateStations.Features.Count);
                    nAB.AddGene(nStationID);
                }

                return nAB;
            }
            return null;
        }

        /// <summary>
        /// 把个体的评停后的结果保存到Ab中
        /// </summary>
        /// <param name="Antibody"></param>
        /// <returns></returns>
        public double EvaluateAb(ref Antibody Antibody)
        {
            // When the data is not loaded or the antibody is not the OMN type, this returns -1 and
            // leaves the antibody untouched.
            if (m_CandidateStations != null && Antibody != null && Antibody is CSOMNAntibody)
            {
                List<int> nStations = (List<int>)Antibody.Genes;
                // The network being scored is the existing stations plus the candidate points the
                // genes select. Copying the list keeps m_ExistingStations unchanged between
                // evaluations.
                List<Coordinate> nStationPnts = new List<Coordinate>(m_ExistingStations);
                for (int i = 0; i < nStations.Count; i++)
                {
                    Point nTempPoint = (Point)m_CandidateStations.Features[nStations[i]].BasicGeometry;
                    nStationPnts.Add(nTempPoint.Coordinate);
                }
                
                //最短距离的平均值
                double nMeanOfDistance = 0;
                // Every candidate, chosen or not, adds its distance to the nearest network point.
                // The score therefore shows how close the whole candidate set lies to the extended
                // network.
                for (int i = 0; i < m_CandidateStations.Features.Count; i++)
                {
                    Point nTempPnt = (Point)m_CandidateStations.Features[i].BasicGeometry;
                    double nMinDistance = -1;
                    //计算监测点i到其它最近的监测点距离
                    for (int j = 0; j < nStationPnts.Count; j++)
                    {
                        double nTempDistance = Math.Pow(nTempPnt.X - nStationPnts[j].X, 2) + Math.Pow(nTempPnt.Y - nStationPnts[j].Y, 2);
                        nTempDistance = Math.Sqrt(nTempDistance);
                        // -1 marks that no distance has been found yet, and zero distances are
                        // skipped. A candidate sitting on a station is measured to the nearest
                        // point at a different position: a chosen candidate at (0,0) with other
                        // points 3 and 5 away contributes 3, not 0.
                        if (nMinDistance<0 && nTempDistance>0)
                        {
                            nMinDistance = nTempDistance;
                        }
                        else
                        {
                            if (nTempDistance > 0)
                            {
                                if (nTempDistance < nMinDistance)
                                {
                                    nMinDistance = nTempDistance;
                                }
                            }
                        }
                    }
                    nMeanOfDistance += nMinDistance;
                }
                // The divisor is the count cached by Initialization, which is the number of terms
                // the loop above summed.
                nMeanOfDistance /= m_CandidateStationsCount;
                Antibody.ObjectiveValues.Clear();
                Antibody.ObjectiveValues.Add(nMeanOfDistance);
                // The first evaluation sets the offset to twice its own mean, so that antibody's
                // affinity equals its mean. For example, a first mean of 50 gives an offset of 100
                // and affinity 50. A later mean of 40 gives 60, and a mean of 120 gives -20, so
                // smaller means rank higher.
                if (m_AffCoe == 0)
                {
                    m_AffCoe = 2*nMeanOfDistance;
                }
                Antibody.Affinity = m_AffCoe - nMeanOfDistance;
                return Antibody.Affinity;
            }
            return -1;
        }


        /// <summary>
        /// 变异个体
        /// </summary>
        /// <param name="Antibody"></param>
        /// <param name="nMuatorRate"></param>
        /// <returns></returns>
        public bool MutateAb(ref Antibody Antibody, double nMuatorRate)
        {
            // The cast assumes an OMN antibody; any other type throws.
            CSOMNAntibody nAB = (CSOMNAntibody)Antibody;
            int nLength = (int)nAB.AntibodyLength;
            for (int i = 0; i < nLength; i++)
            {
                // Each gene mutates on its own with probability nMuatorRate. A rate of 0.1 over
                // five genes changes half a gene per call on average.
                double nRand = m_AgorithmsHelper.NextRandomNumber(0.0, 1.0);
                if (nRand < nMuatorRate)//变异
                {
                    int nTempGene = m_AgorithmsHelper.NextRandomNumber(0, m_CandidateStationsCount);
                    List<int> nGenes = (List<int>)nAB.Genes;
                    bool nNotHas = true;
                    while (nNotHas)
                    {
                        // The check also covers the gene at position i, so a mutated gene always
                        // ends up differing from its old value and from every other current gene.
                        if (nGenes.Contains(nTempGene))//发现是重复数据
                        {
                            nTempGene = m_AgorithmsHelper.NextRandomNumber(0, m_CandidateStationsCount);
                        }
                        else
                        {
                            break;
                        }
                    }
                    nAB.SetGene(nTempGene, i);
                }
            }
            return true;
        }

        /// <summary>
        /// 交叉
        /// </summary>
        /// <param name="Antibody1"></param>
        /// <param name="Antibody2"></param>
        /// <param name="nCrossTemplate"></param>
        /// <returns></returns>
        public bool CrossoverAb(ref Antibody Antibody1, ref Antibody Antibody2, List<bool> nCrossTemplate)
        {            
            //方式二：允许重复
            bool nIsBegainCross = false;
            // Swaps happen at the first position the template marks true and then at every false
            // position after it, while later true positions are left alone. With template
            // F,T,T,F,F on five genes, positions 1, 3 and 4 are swapped. The template must not be
            // longer than either antibody.
            for (int i = 0; i < nCrossTemplate.Count; i++)
            {
                if (nIsBegainCross == false && nCrossTemplate[i])//开始交叉
                {
                    nIsBegainCross = true;
                    //交叉操作
                    int nTemp1 = (int)Antibody1.GetGene(i);
                    int nTemp2 = (int)Antibody2.GetGene(i);
                    // Swapping index by index keeps each gene at its position, but the incoming
                    // index may already appear elsewhere in the receiving antibody.
                    Antibody1.SetGene(nTemp2, i);//不允许更改p1,p2的数据顺序
                    Antibody2.SetGene(nTemp1, i);
                }
                else if (nIsBegainCross && !nCrossTemplate[i])//结束交叉
                {
                    //交叉操作
                    int nTemp1 = (int)Antibody1.GetGene(i);
                    int nTemp2 = (int)Antibody2.GetGene(i);
                    Antibody1.SetGene(nTemp2, i);//不允许更改p1,p2的数据顺序
                    Antibody2.SetGene(nTemp1, i);
                }
            }
            return true;
        }
        #endregion

        #endregion

        /// <summary>
        /// 输出结果,写入到shapefile
        /// </summary>
        /// <returns></returns>
        public bool WriteOptimalResult(List<Antibody> BestAntibody)
        {
            // A null or empty list writes nothing and still returns true.
            if (BestAntibody!=null && BestAntibody.Count>0)
            {
                // This leaves a point file with a LocationID column and no features at the output
                // path before it is opened below, or fails the write when it cannot.
                if (!CheckResultFile())
                {
                    return false;
                }
                ShapefileDataProvider providerWrite = new ShapefileDataProvider();
                IFeatureSet resultfile = providerWrite.Open(m_OptimalLocationsFile);
                // Only the first antibody is written. Each gene is a candidate feature index, and
                // its point is copied as a new output feature.
                for (int i = 0; i < BestAntibody[0].AntibodyLength; i++)
                {
                    int nSelectedIndex = (int)BestAntibody[0].GetGene(i);
                    IFeature nSelectedFeature = m_CandidateStations.GetFeature(nSelectedIndex);
                    Point nPnt = (Point)nSelectedFeature.BasicGeometry;
                    IFeature nNewFeature = resultfile.AddFeature(nPnt);
                    
                    // The candidate's feature id is stored as text, matching the string column
                    // that CheckResultFile puts in place.
                    nNewFeature.DataRow["LocationID"] = nSelectedFeature.Fid.ToString();
                    // The file is saved at i = 0, 100, 200 and so on, then once more after the
                    // loop, so long results reach disk in batches.
                    if (i%100==0)
                    {
                        resultfile.Save();
                    }
                }
                resultfile.Save();
                resultfile.Close();
            }
            return true;
        }

        /// <summary>
        /// 当设置了输出文件后就调用
        /// </summary>
        private bool CheckResultFile()
        {
            try
            {
                IFeatureSet resultfile = null;
                // Three cases follow. An existing point file that has LocationID is emptied in
                // place. An existing file of another type or without the column is deleted and
                // rebuilt. A blank or missing path gets a new file.
                if (m_OptimalLocationsFile.Trim() != "" && File.Exists(m_OptimalLocationsFile))//已存在改文件路径， 打开
                {
                    ShapefileDataProvider nFileProvider = new ShapefileDataProvider();
                    IFeatureSet nOpenFile = nFileProvider.Open(m_OptimalLocationsFile);
                    bool nNotValidate = false;
                    if (nOpenFile.FeatureType!=FeatureType.Point)
                    {
                        nNotValidate = true;
                    }
                    if (!nOpenFile.DataTable.Columns.Contains("LocationID"))
                        nNotValidate = true;
                    if (nNotValidate)
                    {
                        try
                        {
                            //删除文件后再重建文件
                            File.Delete(m_OptimalLocationsFile);
                            resultfile = new FeatureSet(FeatureType.Point);
                            // The rebuilt file takes the candidates' projection so the written
                            // points keep their coordinate system. If the candidates are not
                            // loaded, this throws and the inner catch returns false.
                            resultfile.ProjectionString = m_CandidateStations.ProjectionString;
                            resultfile.DataTable.Columns.Add("LocationID", typeof(string));
                            resultfile.SaveAs(m_OptimalLocationsFile, true);
                            resultfile.Close();
                        }
                        catch
                        {
                            return false;
                        }
                    }
                    else//如果文件的格式正确，清除文件记录
                    {
                        resultfile = nOpenFile;
                        // Index mode is turned off so the features can be removed through the
                        // Features list.
                        resultfile.IndexMode = false;
                        // Removing from the last index down leaves the indices still to be visited
                        // unchanged after each removal.
                        for (int i = resultfile.Features.Count - 1; i > -1; i--)
                        {
                            IFeature nTempFeature = resultfile.GetFeature(i);
                            resultfile.Features.Remove(nTempFeature);
                        }
                        // Clearing and accepting the attribute rows leaves an empty table that
                        // still defines the LocationID column.
                        resultfile.DataTable.Clear();
                        resultfile.DataTable.AcceptChanges();
                        resultfile.Save();
                        resultfile.Close();
                    }
                }
                else//创建新的文件
                {
                    resultfile = new FeatureSet(FeatureType.Point);
                    // Needs the candidates loaded for their projection; otherwise the outer catch
                    // returns false.
                    resultfile.ProjectionString = m_CandidateStations.ProjectionString;
                    resultfile.DataTable.Columns.Add("LocationID", typeof(string));
                    resultfile.SaveAs(m_OptimalLocationsFile, true);
                    resultfile.Close();
                }
            }
            catch
            {
                return false;
            }
            return true;
        }
        #region  执行自定义算子
        /// <summary>
        /// 执行自定义算子
        /// </summary>
        /// <param name="Antibody"></param>
        /// <param name="nOperatorName"></param>
        /// <returns></returns>
        public bool CustomOperator(ref Antibody Antibody, string nOperatorName)
        {
            // Returns true without changing the antibody, whatever operator name is passed.
            return true;
        }

        #endregion

        /// <summary>
        /// 待选点数量
        /// </summary>
        public int AntibodyLength
        {
            get
            {
                // Mirrors NewStationCount, so CreateAb and this length always agree.
                return m_NewStationCount;
            }
        }

        /// <summary>
        /// 新监测点数量
        /// </summary>
        public int NewStationCount
        {
            get { return m_NewStationCount; }
            set { m_NewStationCount = value; }
        }


        #region 读写配置信息
        /// <summary>
        /// 输入-算法结构
        /// 读取编码结构
        /// </summary>
        /// <param name="nEncodeNode"></param>
        /// <param name="nErrorInfo"></param>
        /// <returns></returns>
        public bool ReadEncodeParameters(System.Xml.XmlElement nEncodeNode, ref string nErrorInfo)
        {
            try
            {
                // A missing child element makes SelectSingleNode return null and GetAttribute
                // throw. The catch turns that into the generic error message.
                XmlElement nNewStationFile = (XmlElement)nEncodeNode.SelectSingleNode("./CandidateStationFile");
                m_CandidateStationFile = nNewStationFile.GetAttribute("FileName");

                XmlElement nExistingFile = (XmlElement)nEncodeNode.SelectSingleNode("./ExistingStationFile");
                m_ExistingStationFile = nExistingFile.GetAttribute("FileName");

                XmlElement nNewStationsCount = (XmlElement)nEncodeNode.SelectSingleNode("./NewStationsCount");
                // A non-numeric value makes Convert.ToInt32 throw, which also ends in the catch.
                // The two paths read above have already been assigned by then.
                m_NewStationCount = Convert.ToInt32(nNewStationsCount.GetAttribute("value").ToString());
                // The flag is cleared by hand because these assignments bypass the property
                // setters.
                m_ProblemInitialized = false;

                //判断文件路径是否有效               
                if (!File.Exists(m_CandidateStationFile))
                {
                    // A path that does not exist is replaced by the same file name in the
                    // application's sample data folder, so a stored path ending in cand.shp
                    // becomes that folder plus cand.shp. The new path is not checked here;
                    // ValidateConfigure and Initialization do that.
                    m_CandidateStationFile = Application.StartupPath + "\\Samples\\Data\\Environmental monitoring network\\" + Path.GetFileName(m_CandidateStationFile);
                }
                if (!File.Exists(m_ExistingStationFile))
                {
                    m_ExistingStationFile = Application.StartupPath + "\\Samples\\Data\\Environmental monitoring network\\" + Path.GetFileName(m_ExistingStationFile);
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
        /// 输出-算法结构
        /// 把编码写入到配置文件中
        /// </summary>
        /// <param name="nEncodeNode"></param>
        /// <param name="nErrorInfo"></param>
        /// <returns></returns>
        public bool WriteEncodeParameters(System.Xml.XmlElement nEncodeNode, ref string nErrorInfo)
        {
            try
            {
                // RemoveAll drops the node's children and attributes, so a repeated write replaces
                // the old content instead of appending to it. The three elements match what
                // ReadEncodeParameters reads back.
                nEncodeNode.RemoveAll();
                XmlNode nNewStationFile = nEncodeNode.OwnerDocument.CreateElement("CandidateStationFile");
                nEncodeNode.AppendChild(nNewStationFile);
                XmlAttribute nFileName = nEncodeNode.OwnerDocument.CreateAttribute("FileName");
                nFileName.Value = m_CandidateStationFile;
                nNewStationFile.Attributes.Append(nFileName);

                XmlNode nExistingFile = nEncodeNode.OwnerDocument.CreateElement("ExistingStationFile");
                nEncodeNode.AppendChild(nExistingFile);
                XmlAttribute nExistingFileName = nEncodeNode.OwnerDocument.CreateAttribute("FileName");
                nExistingFileName.Value = m_ExistingStationFile;
                nExistingFile.Attributes.Append(nExistingFileName);

                XmlNode nNewStationsCount = nEncodeNode.OwnerDocument.CreateElement("NewStationsCount");
                nEncodeNode.AppendChild(nNewStationsCount);
                XmlAttribute nStationsValue = nEncodeNode.OwnerDocument.CreateAttribute("value");
                nStationsValue.Value = m_NewStationCount.ToString();
                nNewStationsCount.Attributes.Append(nStationsValue);
                return true;
            }
            catch (Exception ex)
            {
                nErrorInfo = "Wrtting encode information encounter an error:" + ex.Message;
                return false;
            }
        }

        /// <summary>
        /// 判断问题问题参数设置是否正确
        /// </summary>
        /// <param name="nErrorStr"></param>
        /// <returns></returns>
        public bool ValidateConfigure(ref string nErrorStr)
        {
            try
            {
                ShapefileDataProvider nProvider = new ShapefileDataProvider();
                IFeatureSet nFeatures = null;

                // The checks run in a fixed order, and the first failure sets nErrorStr and
                // returns, so only one problem is reported per call.
                if (m_ExistingStationFile == "" || !File.Exists(m_ExistingStationFile))
                {
                    nErrorStr = "please set the Existing Station File.";
                    return false;
                }
                nFeatures = nProvider.Open(m_ExistingStationFile);
                if (nFeatures == null || nFeatures.FeatureType != FeatureType.Point)
                {
                    nErrorStr = "You have to select a point file.";
                    return false;
                }
                if (m_CandidateStationFile == "" || !File.Exists(m_CandidateStationFile))
                {
                    nErrorStr = "please set the Candidate Station File.";
                    return false;
                }
                nFeatures = nProvider.Open(m_CandidateStationFile);
                if (nFeatures == null || nFeatures.FeatureType != FeatureType.Point)
                {
                    nErrorStr = "You have to select a point file.";
                    return false;
                }
                // nFeatures now holds the candidate set, so this count and the one below refer to
                // candidates.
                if (nFeatures.Features.Count < 3)
                {
                    nErrorStr = "The number of candidate stations must grater than 2.";
                    return false;
                }

                // Only a non-empty output path is required. The file itself is created or reset by
                // CheckResultFile when results are written.
                if (m_OptimalLocationsFile == "")
                {
                    nErrorStr = "please set the Optimal Locations File.";
                    return false;
                }
                if (m_NewStationCount < 1)
                {
                    nErrorStr = "The number of new stations must grater than 0.";
                    return false;
                }
                // Mutation draws a site that no gene holds yet, so there must be one to spare.
                if (m_NewStationCount >= nFeatures.Features.Count)
                {
                    nErrorStr = "The number of new stations must be less than the number of candidate stations.";
                    return false;
                }

                return true;
            }
            catch(Exception ex)
            {
                // An exception is shown in a message box and not copied into nErrorStr, which
                // keeps its previous value.
                MessageBox.Show(ex.Message);
                return false;
            }
        }


        /// <summary>
        /// 输入-算法结构
        /// 读取评价函数结构
        /// </summary>
        /// <param name="nEvaluationNode"></param>
        /// <param name="nErrorInfo"></param>
        /// <returns></returns>
        public bool ReadEvaluationParameters(System.Xml.XmlElement nEvaluationNode, ref string nErrorInfo)
        {
            // Returns true without reading anything.
            return true;
        }

        /// <summary>
        /// 输出-算法结构
        /// 把评价集合写入到配置文件中
        /// </summary>
        /// <param name="nEvaluationNode"></param>
        /// <param name="nErrorInfo"></param>
        /// <returns></returns>
        public bool WriteEvaluationParameters(System.Xml.XmlElement nEvaluationNode, ref string nErrorInfo)
        {
            // Returns true and leaves the node unchanged.
            return true;
        }

        /// <summary>
        /// 输入-算法输出参数
        /// 读取验出参数
        /// </summary>
        /// <param name="nOutputNode"></param>
        /// <param name="nErrorInfo"></param>
        /// <returns></returns>
        public bool ReadOutputParameters(System.Xml.XmlElement nOutputNode, ref string nErrorInfo)
        {
            try
            {
                // A missing OptimalLocationsFile element leads to a null reference that the catch
                // turns into an error message.
                XmlElement nOptimalLocationsFile = (XmlElement)nOutputNode.SelectSingleNode("./OptimalLocationsFile");
                // For a bare file name, Path.GetDirectoryName gives an empty string, for which
                // Directory.Exists is false, so such a name is also moved into the sample folder.
                m_OptimalLocationsFile = nOptimalLocationsFile.GetAttribute("FileName");
                //判断文件路径是否有效
                if (!Directory.Exists(Path.GetDirectoryName(m_OptimalLocationsFile)))
                {
                    // The same sample-folder fallback as in ReadEncodeParameters, taken only when
                    // the output file's folder is missing; the file itself may not exist yet.
                    m_OptimalLocationsFile = Application.StartupPath + "\\Samples\\Data\\Environmental monitoring network\\" + Path.GetFileName(m_OptimalLocationsFile);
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
        /// 输出-算法结果
        /// 把评价集合保存到配置文件中
        /// </summary>
        /// <param name="nOutputNode"></param>
        /// <param name="nErrorInfo"></param>
        /// <returns></returns>
        public bool WriteOutputParameters(System.Xml.XmlElement nOutputNode, ref string nErrorInfo)
        {
            try
            {
                // Clears the node first, then writes the single element that ReadOutputParameters
                // expects.
                nOutputNode.RemoveAll();
                XmlNode nOptimalLocationsFile = nOutputNode.OwnerDocument.CreateElement("OptimalLocationsFile");
                nOutputNode.AppendChild(nOptimalLocationsFile);
                XmlAttribute nFileName = nOutputNode.OwnerDocument.CreateAttribute("FileName");
                nFileName.Value = m_OptimalLocationsFile;
                nOptimalLocationsFile.Attributes.Append(nFileName);
                return true;
            }
            catch (Exception ex)
            {
                nErrorInfo = "Writting the output settings encounter an error :" + ex.Message;
                return false;
            }
        }

        #endregion

        #endregion
    }

}
