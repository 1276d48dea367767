namespace ZENRATOR.Tool.Steps
{
    partial class CSStep5
    {
        /// <summary> 
        /// 必需的设计器变量。
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// 清理所有正在使用的资源。
        /// </summary>
        /// <param name="disposing">如果应释放托管资源，为 true；否则为 false。</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Windows 窗体设计器生成的代码

        /// <summary> 
        /// 设计器支持所需的方法 - 不要
        /// 使用代码编辑器修改此方法的内容。
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(CSStep5));
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.lstSteps = new System.Windows.Forms.TreeView();
            this.components = new System.ComponentModel.Container();
            this.imageList1 = new System.Windows.Forms.ImageList(this.components);
            this.txtStepDes = new System.Windows.Forms.RichTextBox();
            this.btnDown = new System.Windows.Forms.Button();
            this.btnUp = new System.Windows.Forms.Button();
            this.btnDelete = new System.Windows.Forms.Button();
            this.btnAdd = new System.Windows.Forms.Button();
            this.gridParameters = new System.Windows.Forms.PropertyGrid();
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.txtMethodCaption = new System.Windows.Forms.TextBox();
            this.cmbAntibodyFunctionName = new System.Windows.Forms.ComboBox();
            this.cmbFunctionName = new System.Windows.Forms.ComboBox();
            this.cmbClassName = new System.Windows.Forms.ComboBox();
            this.label3 = new System.Windows.Forms.Label();
            this.label2 = new System.Windows.Forms.Label();
            this.label4 = new System.Windows.Forms.Label();
            this.label1 = new System.Windows.Forms.Label();
            this.tabMain = new System.Windows.Forms.TabControl();
            this.tabOperatorParas = new System.Windows.Forms.TabPage();
            this.tabAntibodyParas = new System.Windows.Forms.TabPage();
            this.gridAntibodyParas = new System.Windows.Forms.PropertyGrid();
            this.groupBox1.SuspendLayout();
            this.groupBox3.SuspendLayout();
            this.tabMain.SuspendLayout();
            this.tabOperatorParas.SuspendLayout();
            this.tabAntibodyParas.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.lstSteps);
            this.groupBox1.Controls.Add(this.txtStepDes);
            this.groupBox1.Controls.Add(this.btnDown);
            this.groupBox1.Controls.Add(this.btnUp);
            this.groupBox1.Controls.Add(this.btnDelete);
            this.groupBox1.Controls.Add(this.btnAdd);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // lstSteps
            // 
            resources.ApplyResources(this.lstSteps, "lstSteps");
            this.lstSteps.ImageList = this.imageList1;
            this.lstSteps.Name = "lstSteps";
            this.lstSteps.AfterSelect += new System.Windows.Forms.TreeViewEventHandler(this.lstSteps_AfterSelect);
            // 
            // imageList1
            // 
            this.imageList1.ImageStream = ((System.Windows.Forms.ImageListStreamer)(resources.GetObject("imageList1.ImageStream")));
            this.imageList1.TransparentColor = System.Drawing.Color.Transparent;
            this.imageList1.Images.SetKeyName(0, "setting.png");
            // 
            // txtStepDes
            // 
            resources.ApplyResources(this.txtStepDes, "txtStepDes");
            this.txtStepDes.BackColor = System.Drawing.SystemColors.Info;
            this.txtStepDes.Cursor = System.Windows.Forms.Cursors.Hand;
            this.txtStepDes.ForeColor = System.Drawing.SystemColors.InfoText;
            this.txtStepDes.Name = "txtStepDes";
            this.txtStepDes.ReadOnly = true;
            // 
            // btnDown
            // 
            resources.ApplyResources(this.btnDown, "btnDown");
            this.btnDown.Name = "btnDown";
            this.btnDown.UseVisualStyleBackColor = true;
            this.btnDown.Click += new System.EventHandler(this.btnDown_Click);
            // 
            // btnUp
            // 
            resources.ApplyResources(this.btnUp, "btnUp");
            this.btnUp.Name = "btnUp";
            this.btnUp.UseVisualStyleBackColor = true;
            this.btnUp.Click += new System.EventHandler(this.btnUp_Click);
            // 
            // btnDelete
            // 
            resources.ApplyResources(this.btnDelete, "btnDelete");
            this.btnDelete.Name = "btnDelete";
            this.btnDelete.UseVisualStyleBackColor = true;
            this.btnDelete.Click += new System.EventHandler(this.btnDelete_Click);
            // 
            // btnAdd
            // 
            resources.ApplyResources(this.btnAdd, "btnAdd");
            this.btnAdd.Name = "btnAdd";
            this.btnAdd.UseVisualStyleBackColor = true;
            this.btnAdd.Click += new System.EventHandler(this.btnAdd_Click);
            // 
            // gridParameters
            // 
            resources.ApplyResources(this.gridParameters, "gridParameters");
            this.gridParameters.Name = "gridParameters";
            // 
            // groupBox3
            // 
            resources.ApplyResources(this.groupBox3, "groupBox3");
            this.groupBox3.Controls.Add(this.txtMethodCaption);
            this.groupBox3.Controls.Add(this.cmbAntibodyFunctionName);
            this.groupBox3.Controls.Add(this.cmbFunctionName);
            this.groupBox3.Controls.Add(this.cmbClassName);
            this.groupBox3.Controls.Add(this.label3);
            this.groupBox3.Controls.Add(this.label2);
            this.groupBox3.Controls.Add(this.label4);
            this.groupBox3.Controls.Add(this.label1);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.TabStop = false;
            // 
            // txtMethodCaption
            // 
            resources.ApplyResources(this.txtMethodCaption, "txtMethodCaption");
            this.txtMethodCaption.Name = "txtMethodCaption";
            this.txtMethodCaption.ReadOnly = true;
            // 
            // cmbAntibodyFunctionName
            // 
            resources.ApplyResources(this.cmbAntibodyFunctionName, "cmbAntibodyFunctionName");
            this.cmbAntibodyFunctionName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbAntibodyFunctionName.FormattingEnabled = true;
            this.cmbAntibodyFunctionName.Items.AddRange(new object[] {
            resources.GetString("cmbAntibodyFunctionName.Items")});
            this.cmbAntibodyFunctionName.Name = "cmbAntibodyFunctionName";
            this.cmbAntibodyFunctionName.SelectedIndexChanged += new System.EventHandler(this.cmbAntibodyFunctionName_SelectedIndexChanged);
            // 
            // cmbFunctionName
            // 
            resources.ApplyResources(this.cmbFunctionName, "cmbFunctionName");
            this.cmbFunctionName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbFunctionName.FormattingEnabled = true;
            this.cmbFunctionName.Items.AddRange(new object[] {
            resources.GetString("cmbFunctionName.Items")});
            this.cmbFunctionName.Name = "cmbFunctionName";
            this.cmbFunctionName.SelectedIndexChanged += new System.EventHandler(this.cmbFunctionName_SelectedIndexChanged);
            // 
            // cmbClassName
            // 
            resources.ApplyResources(this.cmbClassName, "cmbClassName");
            this.cmbClassName.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.cmbClassName.FormattingEnabled = true;
            this.cmbClassName.Name = "cmbClassName";
            this.cmbClassName.SelectedIndexChanged += new System.EventHandler(this.cmbClassName_SelectedIndexChanged);
            // 
            // label3
            // 
            resources.ApplyResources(this.label3, "label3");
            this.label3.Name = "label3";
            // 
            // label2
            // 
            resources.ApplyResources(this.label2, "label2");
            this.label2.Name = "label2";
            // 
            // label4
            // 
            resources.ApplyResources(this.label4, "label4");
            this.label4.Name = "label4";
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // tabMain
            // 
            resources.ApplyResources(this.tabMain, "tabMain");
            this.tabMain.Controls.Add(this.tabOperatorParas);
            this.tabMain.Controls.Add(this.tabAntibodyParas);
            this.tabMain.Name = "tabMain";
            this.tabMain.SelectedIndex = 0;
            // 
            // tabOperatorParas
            // 
            this.tabOperatorParas.Controls.Add(this.gridParameters);
            resources.ApplyResources(this.tabOperatorParas, "tabOperatorParas");
            this.tabOperatorParas.Name = "tabOperatorParas";
            this.tabOperatorParas.UseVisualStyleBackColor = true;
            // 
            // tabAntibodyParas
            // 
            this.tabAntibodyParas.Controls.Add(this.gridAntibodyParas);
            resources.ApplyResources(this.tabAntibodyParas, "tabAntibodyParas");
            this.tabAntibodyParas.Name = "tabAntibodyParas";
            this.tabAntibodyParas.UseVisualStyleBackColor = true;
            // 
            // gridAntibodyParas
            // 
            resources.ApplyResources(this.gridAntibodyParas, "gridAntibodyParas");
            this.gridAntibodyParas.Name = "gridAntibodyParas";
            // 
            // CSStep5
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.tabMain);
            this.Controls.Add(this.groupBox3);
            this.Controls.Add(this.groupBox1);
            this.Name = "CSStep5";
            this.Load += new System.EventHandler(this.CSStep5_Load);
            this.groupBox1.ResumeLayout(false);
            this.groupBox3.ResumeLayout(false);
            this.groupBox3.PerformLayout();
            this.tabMain.ResumeLayout(false);
            this.tabOperatorParas.ResumeLayout(false);
            this.tabAntibodyParas.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        #endregion
    }
}
