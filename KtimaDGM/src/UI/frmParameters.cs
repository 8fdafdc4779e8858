/*
 * Collects the settings for generating drawing tables and labels, and hands them to the caller
 * through read-only properties once the dialog closes with OK. The constructor builds a DwgType
 * from the supplied list and seeds the PST and DGM polygon lists, with every polygon marked to be
 * created. On Load, saved control values are restored, then the radio-button handler reruns the
 * enable cascade: naming combos, then the prefix and distance controls, then ChangeCheckBoxStatus,
 * and last CheckOk, which decides whether OK is clickable. Shapefile paths and encodings are
 * checked through Dasika.ShpTest, trying fallback encodings when the chosen one fails. Most size
 * and width properties multiply the typed value by the scale denominator.
 */
using KtimaDGM.Classes;
using KtimaDGM.Geometries;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using static KtimaDGM.Classes.HelpingTools;
using Label = System.Windows.Forms.Label;

namespace KtimaDGM.UI
{
    /// <summary>
    /// GUI form for managing settings
    /// </summary>
    public class frmParameters : Form
    {
        #region Private fields

        /// <summary>
        /// Replaced by the constructor's list argument, which is then passed to DwgType.
        /// </summary>
        List<KthmClass> lst = new List<KthmClass>();

        /// <summary>
        /// Built in the constructor with dgmDiorthosi whatever radio is later chosen; it is the
        /// source of the initial PST and DGM polygon lists.
        /// </summary>
        private DwgType dwgtype;
        /// <summary>
        /// Layer names probed with GetEntities; a layer with no entities keeps its row disabled.
        /// Control Tag strings in groupBox2 use these same names, and that is how rows are paired
        /// with layers.
        /// </summary>
        string[] lays = new string[] { "TOPO_PROP", "TOPO_PROP_NEW", "PST_KAEK", "DGM_PROP_FINAL", "BLD", "VST", "VST_FINAL",
                                        "EAS", "EAS_FINAL", "LINE_XM_VST", "DASIKA", "AREA_A", "AREA_D" };
        public List<System.Windows.Forms.CheckBox> checkBoxesWithLayers;
        /// <summary>
        /// Full PST polygon list with per-item ToBeCreated flags; the polygon-selection dialog
        /// replaces it as a whole.
        /// </summary>
        private List<Obdevik> selectedPst;
        /// <summary>
        /// Full DGM polygon list with per-item ToBeCreated flags; the polygon-selection dialog
        /// replaces it as a whole.
        /// </summary>
        private List<Obdevik> selectedDgm;

        /// <summary>
        /// InitializeComponent here never assigns this, so the null check in Dispose skips it.
        /// </summary>
        private System.ComponentModel.IContainer components;
        private ComboBox cmbPolylineDirectionCB;
        private System.Windows.Forms.Label lblTableTextHeight;
        private System.Windows.Forms.Label lblRowHeight;
        private System.Windows.Forms.Label lblBlockRefHeight;
        private System.Windows.Forms.Label lblOffsetValue;
        private System.Windows.Forms.Label lblPolylineDirection;
        private System.Windows.Forms.TextBox txtTableTextHeight;
        private System.Windows.Forms.TextBox txtRowHeight;
        private System.Windows.Forms.TextBox txtBlockRefHeight;
        private System.Windows.Forms.TextBox txtOffsetValue;
        private ComboBox cmbNameProp;
        private System.Windows.Forms.Label lblNameProp;
        private System.Windows.Forms.Label lblNamePst;
        private ComboBox cmbNamePST;
        private System.Windows.Forms.TextBox txtCoordsCol3Width;
        private System.Windows.Forms.TextBox txtCoordsCol2Width;
        private System.Windows.Forms.TextBox txtCoordsCol1Width;
        private System.Windows.Forms.TextBox txtAreasCol3Width;
        private System.Windows.Forms.TextBox txtAreasCol2Width;
        private System.Windows.Forms.TextBox txtAreasCol1Width;
        private System.Windows.Forms.RadioButton radioBtnTopografiko;
        private System.Windows.Forms.RadioButton radioBtnPraksi;
        private System.Windows.Forms.RadioButton radioBtnGeometrikiMetavoli;
        private System.Windows.Forms.TextBox txtDiorCol3Width;
        private System.Windows.Forms.TextBox txtDiorCol2Width;
        private System.Windows.Forms.TextBox txtDiorCol1Width;
        private System.Windows.Forms.Label lblCoordsCol3Width;
        private System.Windows.Forms.Label lblCoordsCol2Width;
        private System.Windows.Forms.Label lblCoordsCol1Width;
        private System.Windows.Forms.Label lblAreasCol3Width;
        private System.Windows.Forms.Label lblAreasCol2Width;
        private System.Windows.Forms.Label lblAreasCol1Width;
        private System.Windows.Forms.Label lblDiorCol2Width;
        private System.Windows.Forms.Label lblDiorCol1Width;
        private System.Windows.Forms.TextBox txtDiorCol5Width;
        private System.Windows.Forms.TextBox txtDiorCol4Width;
        private System.Windows.Forms.Label lblDiorCol5Width;
        private System.Windows.Forms.Label lblDiorCol4Width;
        private System.Windows.Forms.Label lblDiorCol3Width;
        private System.Windows.Forms.Label lblPolyDirection;
        private System.Windows.Forms.Label lblNameDGM;
        private ComboBox cmbNameDgmPropFinal;
        private GroupBox groupBox1;
        private GroupBox groupBox2;
        private GroupBox groupBox3;
        private System.Windows.Forms.Label lblScale;
        private GroupBox pnlCoords;
        private GroupBox pnlAreas;
        private GroupBox pnlDiorthosi;
        private ComboBox cmbNameAreas;
        private System.Windows.Forms.Label lblNameAreas;
        private System.Windows.Forms.Label label4;
        private System.Windows.Forms.TextBox txtDistWidth;
        private GroupBox pnlDists;
        private CheckBox chkCreateCoordFile;
        private ComboBox cmbNameBld;
        private System.Windows.Forms.Label lblNameBld;
        private ComboBox cmbDecimalNum;
        private System.Windows.Forms.Label lblDecimalNum;
        private TextBox txtTableMaxHeight;
        private System.Windows.Forms.Label lblTableMaxHeight;
        private TextBox txtNameProthemaTopoProp;
        private System.Windows.Forms.Label lblNameProthema;
        private ComboBox cmbNameVstFinal;
        private System.Windows.Forms.Label lblNameVstFinal;
        private ComboBox cmbNameVst;
        private System.Windows.Forms.Label lblNameVst;
        private ComboBox cmbNamePropNew;
        private System.Windows.Forms.Label lblNamePropNew;
        private TabControl tabControl1;
        private TabPage tabPageGeneralSettings;
        private TabPage tabPageNameTypes;
        private TabPage tabPageTableSettings;
        private TextBox txtNameProthemaLineXmVst;
        private TextBox txtNameProthemaEasFinal;
        private TextBox txtNameProthemaEas;
        private TextBox txtNameProthemaVstFinal;
        private TextBox txtNameProthemaVst;
        private TextBox txtNameProthemaBld;
        private TextBox txtNameProthemaAreas;
        private TextBox txtNameProthemaDgm;
        private TextBox txtNameProthemaPst;
        private TextBox txtNameProthemaTopoPropNew;
        private ComboBox cmbNameLineXmVst;
        private System.Windows.Forms.Label lblNameLineXmVst;
        private ComboBox cmbNameEasFinal;
        private System.Windows.Forms.Label lblNameEasFinal;
        private ComboBox cmbNameEas;
        private System.Windows.Forms.Label lblNameEas;
        private Label lblToBeCreated;
        private Label lblLayerName;
        private CheckBox chkCreateLineXmVst;
        private CheckBox chkCreateEasFinal;
        private CheckBox chkCreateEas;
        private CheckBox chkCreateVstFinal;
        private CheckBox chkCreateVst;
        private CheckBox chkCreateBld;
        private CheckBox chkCreateDgm;
        private CheckBox chkCreatePst;
        private CheckBox chkCreatePropNew;
        private CheckBox chkCreateProp;
        private Label lblLayerNameType;
        private CheckBox chkIsAtKtima;
        private CheckBox chkWriteOrNo;
        private Label label1;
        private CheckBox chkDistEasFinal;
        private CheckBox chkDistEas;
        private CheckBox chkDistVstFinal;
        private CheckBox chkDistVst;
        private CheckBox chkDistTopoNew;
        private CheckBox chkDistPST;
        private CheckBox chkDistAREAS;
        private CheckBox chkDistBLD;
        private CheckBox chkDistTopo;
        private CheckBox chkDistDGM;
        private CheckBox chkDistLineXmVstCAD;
        private CheckBox chkDistEasFinalCAD;
        private CheckBox chkDistEasCAD;
        private CheckBox chkDistVstFinalCAD;
        private CheckBox chkDistVstCAD;
        private CheckBox chkDistTopoNewCAD;
        private CheckBox chkDistPSTCAD;
        private CheckBox chkDistAREASCAD;
        private CheckBox chkDistBLDCAD;
        private CheckBox chkDistTopoCAD;
        private CheckBox chkDistDGMCAD;
        private Label label2;
        private Button selectDgmPolysButton;
        private Button selectPstPolysButton;
        private CheckBox chkDistDasikaCAD;
        private CheckBox chkDistDasika;
        private CheckBox chkCreateDasika;
        private TextBox txtNameProthemaDasika;
        private ComboBox cmbNameDasika;
        private Label lblNameDasika;
        private TabPage tabPageDasika;
        private Button btnSelectKyrosh;
        private Button btnSelectAnarthsh;
        private Label label3;
        private TextBox txtDasikaTolerance;
        private CheckBox chkCreateDeclaration;
        private CheckBox chkCreateDasikaResults;
        private TextBox txtDasikaFileKyrosh;
        private TextBox txtDasikaFileAnarthsh;
        private Button btnShapefileClear;
        private Label lblShpEncodingKyr;
        private ComboBox cmbShpEncodingKyr;
        private Label lblShpEncodingAna;
        private ComboBox cmbShpEncodingAna;
        private Label lblDasShpAnaStatus;
        private Label lblDasShpKyrStatus;
        private Button noButton;
        private Button yesButton;
        private TabPage tbpExcelInfo;
        private Label lblExcelSaveFileName;
        private TextBox txbExcelSaveFileName;
        private Button btnSelectExcelSaveFileName;
        private Label lblNumberOfDecimals;
        private NumericUpDown nudNumberOfDecimals;
        private CheckBox chkCreateExcelFile;
        private TextBox txtDimHeight;
        private Label lblDimHeight;
        private Label label5;
        private TextBox txtScaleInt;
        private RadioButton radioBtnDasika;
        private CheckBox chkCreateAreaA;
        private CheckBox chkCreateAreaD;
        private ComboBox cmbDecimalNumForDist;
        private Label lblDecimalNumForDist;
        private ComboBox cmbDecimalNumForAreas;
        private Label lblDecimalNumForAreas;

        #endregion

        #region Public uses

        /// <summary>
        /// Obdevik list that is used to Select list items(polygons to be created)
        /// </summary>
        public List<Obdevik> ReturnSelectedPst => selectedPst.Where(x => x.ToBeCreated).ToList();

        /// <summary>
        /// Obdevik list that is used to Select list items(polygons to be created)
        /// </summary>
        public List<Obdevik> ReturnSelectedDgm => selectedDgm.Where(x => x.ToBeCreated).ToList();
        
        /// <summary>
        /// returns DGM type from the radio buttons
        /// </summary>
        public TopoTypeEnum TopoType
        {
            // The radios in groupBox1 exclude one another, so at most one branch matches;
            // dgmPraksi is returned whenever none of the first three is checked.
            get
            {
                if (radioBtnTopografiko.Checked)
                {
                    return TopoTypeEnum.Topo;
                }
                else if (radioBtnGeometrikiMetavoli.Checked)
                {
                    return TopoTypeEnum.dgmDiorthosi;
                }
                else if (radioBtnDasika.Checked)
                {
                    return TopoTypeEnum.dgmDASika;
                }
                else
                {
                    return TopoTypeEnum.dgmPraksi;
                }
            }
        }

        /// <summary>
        /// Parses text from a combobox to a DirectionEnum, enabling us to give a value to the
        /// "direction" property of a Polyline instance.
        /// </summary>
        public Geometries.DirectionEnum ReturnPolyDirection => (Geometries.DirectionEnum)(Enum.Parse(typeof(Geometries.DirectionEnum), this.cmbPolylineDirectionCB.Text));

        public double ReturnScale { get => DwgScale; }
        /// <summary>
        /// Needs a selected item, since a null SelectedItem would throw here; the combo's list
        /// comes from ShapefileUtil.GetEncodings.
        /// </summary>
        public string ReturnEncodingAna { get => cmbShpEncodingAna.SelectedItem.ToString(); }
        /// <summary>
        /// Needs a selected item in the same way as the Ana encoding above.
        /// </summary>
        public string ReturnEncodingKyr { get => cmbShpEncodingKyr.SelectedItem.ToString(); }

        /// <summary>
        /// Parses PointNameType combobox to the corresponding Enum
        /// </summary>
        public ObdevikLabeler.PointNameTypeEnum ReturnPstPointNameType => Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNamePST.Text, out ObdevikLabeler.PointNameTypeEnum result) ? result : 0;
        /// <summary>
        /// Same pattern as the PST property: a failed parse yields 0, the enum's zero value. This
        /// TryParse overload is case-sensitive, so the items "Alpha" and "alpha" are looked up as
        /// different names.
        /// </summary>
        public ObdevikLabeler.PointNameTypeEnum ReturnPropPointNameType => Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameProp.Text, out ObdevikLabeler.PointNameTypeEnum result) ? result : 0;
        public ObdevikLabeler.PointNameTypeEnum ReturnPropNewPointNameType => Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNamePropNew.Text, out ObdevikLabeler.PointNameTypeEnum result) ? result : 0;
        public ObdevikLabeler.PointNameTypeEnum ReturnDgmPropFinalNameType => Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameDgmPropFinal.Text, out ObdevikLabeler.PointNameTypeEnum result) ? result : 0;
        public ObdevikLabeler.PointNameTypeEnum ReturnIntersectionPointNameType => Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameAreas.Text, out ObdevikLabeler.PointNameTypeEnum result) ? result : 0;
        public ObdevikLabeler.PointNameTypeEnum ReturnBldPointNameType => Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameBld.Text, out ObdevikLabeler.PointNameTypeEnum result) ? result : 0;
        public ObdevikLabeler.PointNameTypeEnum ReturnVstPointNameType => Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameVst.Text, out ObdevikLabeler.PointNameTypeEnum result) ? result : 0;
        public ObdevikLabeler.PointNameTypeEnum ReturnVstFinalPointNameType => Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameVstFinal.Text, out ObdevikLabeler.PointNameTypeEnum result) ? result : 0;
        public ObdevikLabeler.PointNameTypeEnum ReturnEasPointNameType => Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameEas.Text, out ObdevikLabeler.PointNameTypeEnum result) ? result : 0;
        public ObdevikLabeler.PointNameTypeEnum ReturnEasFinalPointNameType => Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameEasFinal.Text, out ObdevikLabeler.PointNameTypeEnum result) ? result : 0;
        public ObdevikLabeler.PointNameTypeEnum ReturnLineXmVstPointNameType => Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameLineXmVst.Text, out ObdevikLabeler.PointNameTypeEnum result) ? result : 0;
        public ObdevikLabeler.PointNameTypeEnum ReturnDasikaPointNameType => Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameDasika.Text, out ObdevikLabeler.PointNameTypeEnum result) ? result : 0;

        //Returns prefixes
        public string ReturnPrefixPst => txtNameProthemaPst.Text;
        /// <summary>
        /// Prefixes are returned as typed and may be empty; no property validates them.
        /// </summary>
        public string ReturnPrefixTopo => txtNameProthemaTopoProp.Text;
        public string ReturnPrefixTopoNew => txtNameProthemaTopoPropNew.Text;
        public string ReturnPrefixDgm => txtNameProthemaDgm.Text;
        public string ReturnPrefixIntersection => txtNameProthemaAreas.Text;
        public string ReturnPrefixBld => txtNameProthemaBld.Text;
        public string ReturnPrefixVst => txtNameProthemaVst.Text;
        public string ReturnPrefixVstFinal => txtNameProthemaVstFinal.Text;
        public string ReturnPrefixEas => txtNameProthemaEas.Text;
        public string ReturnPrefixEasFinal => txtNameProthemaEasFinal.Text;
        public string ReturnPrefixLineXmVst => txtNameProthemaLineXmVst.Text;
        public string ReturnPrefixDasika => txtNameProthemaDasika.Text;

        /// <summary>
        /// Return Scale
        /// </summary>
        private double DwgScale => Convert.ToDouble(this.txtScaleInt.Text);

        /// <summary>
        /// Whether or not to create coordinate excel file
        /// </summary>
        public bool CreateCoordFile => chkCreateCoordFile.Checked;

        #region Parameters for Table settings

        /// <summary>
        /// Returns "Table Header Height" multiplied by scale
        /// </summary>
        public double ReturnTbTxtHeight => Convert.ToDouble(this.txtTableTextHeight.Text) * DwgScale;

        /// <summary>
        /// Returns "Table Rows Height" multiplied by scale
        /// </summary>
        public double ReturnRowHeight => Convert.ToDouble(this.txtRowHeight.Text) * DwgScale;

        /// <summary>
        /// Returns "Text height inside the polygon" multiplied by scale
        /// </summary>
        public double ReturnBlTxtHeight => Convert.ToDouble(this.txtBlockRefHeight.Text) * DwgScale;

        /// <summary>
        /// Returns the "Text offset" multiplied by scale
        /// </summary>
        public double ReturnOffsetValue => Convert.ToDouble(this.txtOffsetValue.Text)*DwgScale;

        /// <summary>
        /// Example: default "0.002" at scale 50 gives 0.1 drawing units.
        /// </summary>
        public double ReturnDimHeight => Convert.ToDouble(this.txtDimHeight.Text) * DwgScale;

        /// <summary>
        /// Returns the number format chosen for the decimals, as a string
        /// </summary>
        public string ReturnDecimalNum => this.cmbDecimalNum.Text;
        /// <summary>
        /// Returns a format pattern taken from the items "0" to "0.0000", not a count; the
        /// constructor picks "0.000".
        /// </summary>
        public string ReturnDecimalNumForDist => this.cmbDecimalNumForDist.Text;
        public string ReturnDecimalNumForAreas => this.cmbDecimalNumForAreas.Text;

        /// <summary>
        /// Returns the "Max Height" of the tables multiplied by scale
        /// </summary>
        public double ReturnTableMaxHeight => Convert.ToDouble(txtTableMaxHeight.Text) * DwgScale;
        #endregion


        /// <summary>
        /// Returns the value of the check box that handles the variable for "IsAtKtima"
        /// </summary>
        public bool ReturnIsAtKtima => chkIsAtKtima.Enabled && chkIsAtKtima.Checked;
        /// <summary>
        /// Returns the value of the check box that handles the variable for "WriteOrNo"
        /// </summary>
        public bool ReturnWriteOrNo => chkWriteOrNo.Enabled && chkWriteOrNo.Checked;

        #region Create or not a table checkboxes
        /// <summary>
        /// A table flag needs the box enabled as well as checked, so a box left checked but
        /// disabled by a mode or layer change reads as false.
        /// </summary>
        public bool returnTopoProp => chkCreateProp.Enabled && chkCreateProp.Checked;
        public bool returnTopoPropNew => chkCreatePropNew.Enabled && chkCreatePropNew.Checked;
        public bool returnPst => chkCreatePst.Enabled && chkCreatePst.Checked;
        public bool returnDgm => chkCreateDgm.Enabled && chkCreateDgm.Checked;
        public bool returnBld => chkCreateBld.Enabled && chkCreateBld.Checked;
        public bool returnVst => chkCreateVst.Enabled && chkCreateVst.Checked;
        public bool returnVstFinal => chkCreateVstFinal.Enabled && chkCreateVstFinal.Checked;
        public bool returnEas => chkCreateEas.Enabled && chkCreateEas.Checked;
        public bool returnEasFinal => chkCreateEasFinal.Enabled && chkCreateEasFinal.Checked;
        public bool returnLineXmVst => chkCreateLineXmVst.Enabled && chkCreateLineXmVst.Checked;
        public bool returnDasika => chkCreateDasika.Enabled && chkCreateDasika.Checked;
        public bool returnAreaA => chkCreateAreaA.Enabled && chkCreateAreaA.Checked;
        public bool returnAreaD => chkCreateAreaD.Enabled && chkCreateAreaD.Checked;
        #endregion

        #region Create or not a dist column
        /// <summary>
        /// Folds AREA_D into AREA_A and maps that to the shared "AREAS" tag, because both area
        /// types share one row of controls; any other type relies on its enum name equalling the
        /// control Tag, such as DASIKA giving "DASIKA". Returns the enabled-and-checked state of
        /// the first matching CAD-suffixed distance box, which decides whether distances go in the
        /// drawing.
        /// </summary>
        public bool GetCoordsDist(Obdevik.ObdevikTypeEnum obdevikType)
        {
            var type_ = obdevikType == Obdevik.ObdevikTypeEnum.AREA_D ? Obdevik.ObdevikTypeEnum.AREA_A : obdevikType;
            var tag = type_ == Obdevik.ObdevikTypeEnum.AREA_A ? "AREAS" : type_.ToString();
            foreach (CheckBox cb in groupBox2.Controls.OfType<CheckBox>())
            {
                // Name tests come before the Tag test and short-circuit, so only chkDist boxes
                // have their Tag read, and every one of those has a Tag set in
                // InitializeComponent.
                if (cb.Name.EndsWith("CAD") && cb.Name.StartsWith("chkDist") && (cb.Tag.ToString() == tag))
                    return (cb.Enabled && cb.Checked);
            }
            // Reached only when no CAD distance box carries the tag.
            return false;
        }
        #endregion

        #region Dasikes stuff
        public string DasikaFileAnarthsh => txtDasikaFileAnarthsh.Text;
        public string DasikaFileKyrosh => txtDasikaFileKyrosh.Text;
        public double DasikaAreaTolerance => Convert.ToDouble(txtDasikaTolerance.Text);
        public bool ReturnDasikaResultsTbl => chkCreateDasikaResults.Checked && chkCreateDasikaResults.Enabled;
        public bool ReturnDeclaration => chkCreateDeclaration.Checked && chkCreateDeclaration.Enabled;
        #endregion

        #region Returns of the widths of the columns of tables
        /// <summary>
        /// Return the  width of the coordinates table columns with "_winAreas" be multiplied by the scale
        /// </summary>
        public double ReturnAreaColumn1Width => Convert.ToDouble(txtAreasCol1Width.Text) * DwgScale;
        /// <summary>
        /// Return the  width of the coordinates table columns with "_winAreas" be multiplied by the scale
        /// </summary>
        public double ReturnAreaColumn2Width => Convert.ToDouble(txtAreasCol2Width.Text) * DwgScale;
        /// <summary>
        /// Return the  width of the coordinates table columns with "_winAreas" be multiplied by the scale
        /// </summary>
        public double ReturnAreaColumn3Width => Convert.ToDouble(txtAreasCol3Width.Text) * DwgScale;
        /// <summary>
        /// Return the  width of the coordinates table columns with "_winCoords" be multiplied by the scale
        /// </summary>
        public double ReturnCoordsColumn1Width => Convert.ToDouble(txtCoordsCol1Width.Text) * DwgScale;
        /// <summary>
        /// Return the  width of the coordinates table columns with "_winCoords" be multiplied by the scale
        /// </summary>
        public double ReturnCoordsColumn2Width => Convert.ToDouble(txtCoordsCol2Width.Text) * DwgScale;
        /// <summary>
        /// Return the  width of the coordinates table columns with "_winCoords" be multiplied by the scale
        /// </summary>
        public double ReturnCoordsColumn3Width => Convert.ToDouble(txtCoordsCol3Width.Text) * DwgScale;
        /// <summary>
        /// Return the  width of the coordinates table columns with distances to be multiplied by the scale
        /// </summary>
        public double GetCoordsDistWidth(Obdevik.ObdevikTypeEnum obdevikType)
        {
            // Same type-to-tag folding as GetCoordsDist: AREA_D and AREA_A both become "AREAS".
            var type_ = obdevikType == Obdevik.ObdevikTypeEnum.AREA_D ? Obdevik.ObdevikTypeEnum.AREA_A : obdevikType;
            var tag = type_ == Obdevik.ObdevikTypeEnum.AREA_A ? "AREAS" : type_.ToString();
            foreach (CheckBox cb in groupBox2.Controls.OfType<CheckBox>())
            {
                // Picks the distance box without the CAD suffix, which controls the distance
                // column in the table rather than distances in the drawing.
                if (cb.GetType() == typeof(CheckBox) && !cb.Name.EndsWith("CAD") && cb.Name.StartsWith("chkDist") && (cb.Tag.ToString() == tag))
                {
                    // Example: width "0.040" at scale 50 gives 2.0; a box that is unchecked or
                    // disabled gives 0.0, so callers can size the table without a distance column.
                    if (cb.Enabled && cb.Checked)
                        return Convert.ToDouble(txtDistWidth.Text) * DwgScale;
                    else
                        return 0.0;
                }
            }
            // No matching table box, as for LINE_XM_VST, which has only a CAD box; the result is a
            // zero width.
            return 0.0;
        }

        /// <summary>
        /// Return the  width of the coordinates table columns with "_winDiorthosis" be multiplied by the scale
        /// </summary>
        public double ReturnDiorthosiColumn1Width => Convert.ToDouble(txtDiorCol1Width.Text) * DwgScale;
        /// <summary>
        /// Return the  width of the coordinates table columns with "_winDiorthosis" be multiplied by the scale
        /// </summary>
        public double ReturnDiorthosiColumn2Width => Convert.ToDouble(txtDiorCol2Width.Text) * DwgScale;
        /// <summary>
        /// Return the  width of the coordinates table columns with "_winDiorthosis" be multiplied by the scale
        /// </summary>
        public double ReturnDiorthosiColumn3Width => Convert.ToDouble(txtDiorCol3Width.Text) * DwgScale;
        /// <summary>
        /// Return the  width of the coordinates table columns with "_winDiorthosis" be multiplied by the scale
        /// </summary>
        public double ReturnDiorthosiColumn4Width => Convert.ToDouble(txtDiorCol4Width.Text) * DwgScale;
        /// <summary>
        /// Return the  width of the coordinates table columns with "_winDiorthosis" be multiplied by the scale
        /// </summary>
        public double ReturnDiorthosiColumn5Width => Convert.ToDouble(txtDiorCol5Width.Text) * DwgScale;

        #endregion

        /// <summary>
        /// Enable "yesButton" Button
        /// </summary>
        private void CheckOk(object sender, EventArgs e)
        {
            // Reused by every width and height test; the && chain short-circuits, so each "> 0"
            // reads the value parsed just before it.
            double _dblTest;
            // A deferred LINQ query over the chkCreate boxes, re-enumerated at each Any below, so
            // it reflects their state at the moment it is evaluated.
            IEnumerable<CheckBox> checkBoxes = groupBox2.Controls.OfType<CheckBox>().Where(x => x.Name.Contains("chkCreate"));

            // OK is enabled only if every width and height parses as a positive number, offset and
            // tolerance parse (any sign), direction parses, scale is non-empty, each enabled
            // naming combo parses, every decimal format is set, and at least one create box is
            // both enabled and checked. Example: row height "0" fails the "> 0" test and disables
            // OK; a disabled naming combo is skipped through its ": true" branch.
            yesButton.Enabled = (double.TryParse(txtAreasCol1Width.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtAreasCol2Width.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtAreasCol3Width.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtCoordsCol1Width.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtCoordsCol2Width.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtCoordsCol3Width.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtDiorCol1Width.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtDiorCol2Width.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtDiorCol3Width.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtDiorCol4Width.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtDiorCol5Width.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtTableTextHeight.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtRowHeight.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtBlockRefHeight.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtDistWidth.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtTableMaxHeight.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtDimHeight.Text, out _dblTest) && _dblTest > 0 &&
                double.TryParse(txtOffsetValue.Text, out double val2) && 
                double.TryParse(txtDasikaTolerance.Text, out double val3) &&
                Enum.TryParse<DirectionEnum>(cmbPolylineDirectionCB.Text, out DirectionEnum dir_enum) &&
                txtScaleInt.Text.Length > 0 && 
                (cmbNameAreas.Enabled? Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameAreas.Text, out ObdevikLabeler.PointNameTypeEnum namePointType_Enum):true) &&
                (cmbNameProp.Enabled ? Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameProp.Text, out namePointType_Enum):true) &&
                (cmbNamePropNew.Enabled ? Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNamePropNew.Text, out namePointType_Enum):true) &&
                (cmbNamePST.Enabled ? Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNamePST.Text, out namePointType_Enum):true) &&
                (cmbNameBld.Enabled ? Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameBld.Text, out namePointType_Enum):true) &&
                (cmbNameDgmPropFinal.Enabled ? Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameDgmPropFinal.Text, out namePointType_Enum):true) &&
                (cmbNameVst.Enabled ? Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameVst.Text, out namePointType_Enum):true) &&
                (cmbNameVstFinal.Enabled ? Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameVstFinal.Text, out namePointType_Enum):true) &&
                (cmbNameEas.Enabled ? Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameEas.Text, out namePointType_Enum):true) &&
                (cmbNameEasFinal.Enabled ? Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameEasFinal.Text, out namePointType_Enum):true) &&
                (cmbNameLineXmVst.Enabled ? Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameLineXmVst.Text, out namePointType_Enum):true) &&
                (cmbNameDasika.Enabled ? Enum.TryParse<ObdevikLabeler.PointNameTypeEnum>(cmbNameDasika.Text, out namePointType_Enum):true) &&
                cmbDecimalNumForAreas.Text != "" &&
                checkBoxes.Any(x => x.Checked && x.Enabled) && cmbDecimalNumForDist.Text != "" &&
                checkBoxes.Any(x => x.Checked && x.Enabled) && cmbDecimalNum.Text != "");

        }
        #endregion

        /// <summary>
        /// Set only by the cancel handler; it stays false when the form is closed with OK.
        /// </summary>
        public bool ReturnCancelButtonClicked { get; set; }

        #region Constructor, Disposer, Clicks
        /// <summary>
        /// Main constructor
        /// </summary>
        public frmParameters(List<KthmClass> list, double toler)
        {
            // Must come first, since every following line touches controls it creates.
            this.InitializeComponent();
            checkBoxesWithLayers = new List<CheckBox>();
            lst = list;
            // Check runs with the passed tolerance before GeotemsPst and GeotemsFinal are read
            // below.
            dwgtype = new DwgType(TopoTypeEnum.dgmDiorthosi,lst);
            dwgtype.Check(true, toler);
            // Get pst selected list
            selectedPst = dwgtype.GeotemsPst.Where(x=>x.Code!="ΤΡΥΠΑ").ToList();
            // Every listed polygon starts as to-be-created, so ReturnSelectedPst returns all of
            // them unless the user narrows the list with the selection dialog. Items whose Code
            // equals the excluded marker are left out first.
            selectedPst.ForEach(x => x.ToBeCreated = true);

            // Get dgm selected list
            selectedDgm = dwgtype.GeotemsFinal.Where(x => x.Code != "ΤΡΥΠΑ").ToList();
            // Same as for PST: every final polygon without the excluded code starts as
            // to-be-created.
            selectedDgm.ForEach(x => x.ToBeCreated = true);

            // Binding a non-empty list can raise SelectedIndexChanged, which goes into
            // LoadParametersAndTest; the path boxes are still empty at this point, so that call
            // only sets the status label to its not-valid text.
            cmbShpEncodingAna.DataSource = ShapefileUtil.GetEncodings();
            // Same binding for the Kyrosh encoding combo, with the same possible status-label
            // update.
            cmbShpEncodingKyr.DataSource = ShapefileUtil.GetEncodings();

            // Index 3 selects "0.000" from the items "0" to "0.0000"; saved settings restored on
            // Load may override it.
            cmbDecimalNum.SelectedIndex = 3;
            // Index 3 selects "0.000" for distances, subject to the same Load override.
            cmbDecimalNumForDist.SelectedIndex = 3;
            // Index 3 selects "0.000" for areas, subject to the same Load override.
            cmbDecimalNumForAreas.SelectedIndex = 3;
            // Index 1 selects "CCW" from the items "CW" and "CCW".
            this.cmbPolylineDirectionCB.SelectedIndex = 1;
            // Each naming combo in groupBox2 has the items "Alpha", "alpha" and "Number", so index
            // 1 preselects "alpha" until Load restores saved values.
            foreach (ComboBox cb in this.groupBox2.Controls.OfType<ComboBox>())
            {
                cb.SelectedIndex = 1;
            }
        }

        protected override void Dispose(bool disposing)
        {
            // Owned components are released only on an explicit dispose, never from a finalizer
            // pass.
            if (disposing && components != null)
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        private void Parameters_Load(object sender, EventArgs e)
        {
            // The form stays hidden while saved values are restored and the enable cascade reruns,
            // and is shown again afterwards.
            Visible = false;
            // Restores the values that okButton_Click saved; it runs after the constructor
            // defaults, so saved values take precedence.
            Sydevex.WinForm.SettingManager.UIManager.SetUserSettings(this, Properties.Settings.Default.frmPropertiesControlValue);
            // Called directly to recompute every enable state from the restored radio and checkbox
            // values, ending in CheckOk.
            radioBtnTopografiko_CheckedChanged(sender, e);
            // Applies the Excel tab's enabled state to match the restored checkbox.
            chkCreateExcelFile_CheckedChanged(sender, e);
            Visible = true;
        }

        private void okButton_Click(object sender, EventArgs e)
        {
            // Asks for confirmation when either forest shapefile path is set; answering No returns
            // with the dialog still open and nothing saved.
            if (txtDasikaFileAnarthsh.Text != "" || txtDasikaFileKyrosh.Text != "")
            {
                if (MessageBox.Show("Υπάρχει επιλεγμένο αρχείο shapfile Δασικών, επιθυμείτε να συνεχίσετε;", "",
                    MessageBoxButtons.YesNo, MessageBoxIcon.Asterisk) == DialogResult.No)
                    return;
            }

            //Get Controls
            List<Control> list_ = this.groupBox2.Controls.OfType<CheckBox>().Cast<Control>().ToList();
            list_.AddRange(this.groupBox2.Controls.OfType<TextBox>().ToList());
            
            //Saving settings
            Properties.Settings.Default.frmPropertiesControlValue = Sydevex.WinForm.SettingManager.UIManager.GetUserSettings(this, null);
            // Persists the control values that Parameters_Load restores the next time the form
            // opens.
            Properties.Settings.Default.Save();

            // The caller reads the public properties only after seeing OK; setting DialogResult
            // before Close is what reports it.
            this.DialogResult = DialogResult.OK;
            Close();
        }
        private void cancelButton_Click(object sender, EventArgs e)
        {
            // Lets the caller tell an explicit Cancel apart from other ways of closing.
            ReturnCancelButtonClicked = true;
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void ChangeCheckBoxStatus()
        {
            // Layers in lays that have at least one entity in the drawing; GetEntities comes from
            // the static HelpingTools import.
            List<string> laysOnTable = lays.ToList().Where(x => GetEntities(x).Count > 0).ToList();
            // DASIKA is added without checking the drawing, so its create box is gated only by the
            // mode and shapefile rule below.
            laysOnTable.Add("DASIKA");
            // The AREA_A and AREA_D boxes both carry the Tag "AREAS", so that combined tag must be
            // present for the final layer gate to keep either box enabled.
            if (laysOnTable.Contains("AREA_A") || laysOnTable.Contains("AREA_D"))
                laysOnTable.Add("AREAS");
            // Each chkCreate box first gets a rule based on the diagram type, and the last line of
            // the loop then ANDs that rule with layer presence.
            foreach (CheckBox cb in groupBox2.Controls.OfType<CheckBox>().Where(x => x.Name.Contains("chkCreate")))
            {
                //user may check the DGM checkbox only when ΔΓΜ ΠΡΑΞΗΣ, ΔΓΜ ΓΕΩΜΕΤΡΙΚΩΝ ΜΕΤΑΒΟΛΩΝ or ΔΑΣΙΚΑ
                if (cb == chkCreateDgm)
                    chkCreateDgm.Enabled = radioBtnGeometrikiMetavoli.Checked | radioBtnPraksi.Checked | radioBtnDasika.Checked;
                // user may check the pst checkbox when ΤΟΠΟΓΡΑΦΙΚΟ inside the cadastre area, ΔΓΜ ΠΡΑΞΗΣ, ΔΓΜ ΓΕΩΜΕΤΡΙΚΩΝ ΜΕΤΑΒΟΛΩΝ or ΔΑΣΙΚΑ
                if (cb == chkCreatePst)
                    chkCreatePst.Enabled = (radioBtnTopografiko.Checked && chkIsAtKtima.Checked) |
                        radioBtnPraksi.Checked | radioBtnGeometrikiMetavoli.Checked | radioBtnDasika.Checked;
                // user may check the prop checkbox when ΤΟΠΟΓΡΑΦΙΚΟ, ΔΓΜ ΠΡΑΞΗΣ, ΔΓΜ ΓΕΩΜΕΤΡΙΚΩΝ ΜΕΤΑΒΟΛΩΝ or ΔΑΣΙΚΑ
                if (cb == chkCreateProp)
                    chkCreateProp.Enabled = radioBtnTopografiko.Checked | radioBtnGeometrikiMetavoli.Checked | radioBtnPraksi.Checked | radioBtnDasika.Checked;
                // user may check the propNew checkbox only when ΤΟΠΟΓΡΑΦΙΚΟ, ΔΓΜ ΠΡΑΞΗΣ or ΔΓΜ ΓΕΩΜΕΤΡΙΚΩΝ ΜΕΤΑΒΟΛΩΝ
                if (cb == chkCreatePropNew)
                    chkCreatePropNew.Enabled = radioBtnTopografiko.Checked | radioBtnGeometrikiMetavoli.Checked | radioBtnPraksi.Checked;
                // user may check the bld checkbox when ΤΟΠΟΓΡΑΦΙΚΟ, ΔΓΜ ΠΡΑΞΗΣ, ΔΓΜ ΓΕΩΜΕΤΡΙΚΩΝ ΜΕΤΑΒΟΛΩΝ or ΔΑΣΙΚΑ
                if (cb == chkCreateBld)
                    chkCreateBld.Enabled = radioBtnTopografiko.Checked | radioBtnGeometrikiMetavoli.Checked | radioBtnPraksi.Checked | radioBtnDasika.Checked;
                // user may check the vst checkbox only when ΤΟΠΟΓΡΑΦΙΚΟ, ΔΓΜ ΠΡΑΞΗΣ or ΔΑΣΙΚΑ
                if (cb == chkCreateVst)
                    chkCreateVst.Enabled = radioBtnPraksi.Checked | radioBtnTopografiko.Checked | radioBtnDasika.Checked;
                // user may check the vstFinal checkbox only when ΔΓΜ ΠΡΑΞΗΣ, ΔΓΜ ΓΕΩΜΕΤΡΙΚΩΝ ΜΕΤΑΒΟΛΩΝ or ΔΑΣΙΚΑ
                if (cb == chkCreateVstFinal)
                    chkCreateVstFinal.Enabled = radioBtnPraksi.Checked | radioBtnGeometrikiMetavoli.Checked | radioBtnDasika.Checked;
                // user may check the eas checkbox only when ΤΟΠΟΓΡΑΦΙΚΟ, ΔΓΜ ΠΡΑΞΗΣ or ΔΑΣΙΚΑ
                if (cb == chkCreateEas)
                    chkCreateEas.Enabled = radioBtnPraksi.Checked | radioBtnTopografiko.Checked | radioBtnDasika.Checked;
                // user may check the easFinal checkbox only when ΔΓΜ ΠΡΑΞΗΣ, ΔΓΜ ΓΕΩΜΕΤΡΙΚΩΝ ΜΕΤΑΒΟΛΩΝ or ΔΑΣΙΚΑ
                if (cb == chkCreateEasFinal)
                    chkCreateEasFinal.Enabled = radioBtnPraksi.Checked | radioBtnGeometrikiMetavoli.Checked | radioBtnDasika.Checked;
                // user may check the lineXmVst checkbox only when ΔΓΜ ΠΡΑΞΗΣ, ΔΓΜ ΓΕΩΜΕΤΡΙΚΩΝ ΜΕΤΑΒΟΛΩΝ or ΔΑΣΙΚΑ
                if (cb == chkCreateLineXmVst)
                    chkCreateLineXmVst.Enabled = radioBtnPraksi.Checked | radioBtnGeometrikiMetavoli.Checked | radioBtnDasika.Checked;

                //user may check the dasika checkbox only when ΤΟΠΟΓΡΑΦΙΚΟ or ΔΑΣΙΚΑ and a forest shapefile is selected
                if (cb == chkCreateDasika)
                    chkCreateDasika.Enabled = (radioBtnTopografiko.Checked | radioBtnDasika.Checked) &&
                        (txtDasikaFileAnarthsh.Text != "" || txtDasikaFileKyrosh.Text != "");

                // The AREA_A and AREA_D boxes are both enabled and shown only in the
                // forest-services diagram mode.
                if (cb == chkCreateAreaA)
                {
                    chkCreateAreaA.Enabled = radioBtnDasika.Checked;
                    chkCreateAreaA.Visible = radioBtnDasika.Checked;
                }
                if (cb == chkCreateAreaD)
                {
                    chkCreateAreaD.Enabled = radioBtnDasika.Checked;
                    chkCreateAreaD.Visible = radioBtnDasika.Checked;
                }

                // Final gate on layer presence. Example: in Topografiko mode with no BLD entities,
                // chkCreateBld is disabled here even though the rule above enabled it.
                cb.Enabled = cb.Enabled && laysOnTable.Contains((string)cb.Tag);
            }
        }

        /// <summary>
        /// Shared by the first three radios and chkIsAtKtima. radioBtnDasika has no handler of its
        /// own, but selecting it still runs this method through the CheckedChanged of the radio
        /// being cleared. A change between radios therefore runs it twice, once for each radio.
        /// </summary>
        private void radioBtnTopografiko_CheckedChanged(object sender, EventArgs e)
        {
            #region Textboxes
            //Area table
            pnlAreas.Enabled = radioBtnPraksi.Checked | radioBtnGeometrikiMetavoli.Checked;
            //Diorthosi table
            pnlDiorthosi.Enabled = radioBtnGeometrikiMetavoli.Checked;
            #endregion

            #region Label options
            //Poia layers yparxoun sto sxedio
            IEnumerable<string> values = lays.Where(x => GetEntities(x).Count > 0);

            //Topografiko checkbox "ΕΝΤΟΣ ΚΤΗΜΑΤΟΛΟΓΙΟΥ"
            chkIsAtKtima.Enabled = radioBtnTopografiko.Checked;

            //Change Enable for ComboBox AREA_A/D
            bool isEnableCmbNameAreas = ComboBoxEnabledAndVisible(cmbNameAreas, radioBtnGeometrikiMetavoli.Checked || radioBtnDasika.Checked,radioBtnDasika.Checked);

            //Change Enable for ComboBoxes according to the create-table checkboxes
            bool isEnableCmbNameDgmPropFinal = ComboBoxEnabledAndVisible(cmbNameDgmPropFinal, chkCreateDgm.Enabled && chkCreateDgm.Checked,radioBtnDasika.Checked);
            // These read the create boxes' Enabled state as the previous pass left it, because
            // ChangeCheckBoxStatus recomputes it only further down.
            bool isEnableCmbNameProp = ComboBoxEnabledAndVisible(cmbNameProp, chkCreateProp.Enabled && chkCreateProp.Checked,radioBtnDasika.Checked);
            bool isEnableCmbNamePropNew = ComboBoxEnabledAndVisible(cmbNamePropNew, chkCreatePropNew.Enabled && chkCreatePropNew.Checked,radioBtnDasika.Checked);
            // Its result also drives selectPstPolysButton, through cmbNamePST.Enabled, after the
            // layer filter.
            bool isEnableCmbNamePST = ComboBoxEnabledAndVisible(cmbNamePST, chkCreatePst.Enabled && chkCreatePst.Checked, radioBtnDasika.Checked);
            bool isEnableCmbNameBld = ComboBoxEnabledAndVisible(cmbNameBld, chkCreateBld.Enabled && chkCreateBld.Checked,radioBtnDasika.Checked);
            bool isEnableCmbNameVst = ComboBoxEnabledAndVisible(cmbNameVst, chkCreateVst.Enabled && chkCreateVst.Checked,radioBtnDasika.Checked);
            bool isEnableCmbNameVstFinal = ComboBoxEnabledAndVisible(cmbNameVstFinal, chkCreateVstFinal.Enabled && chkCreateVstFinal.Checked,radioBtnDasika.Checked);
            bool isEnableCmbNameEas = ComboBoxEnabledAndVisible(cmbNameEas, chkCreateEas.Enabled && chkCreateEas.Checked,radioBtnDasika.Checked);
            bool isEnableCmbNameEasFinal = ComboBoxEnabledAndVisible(cmbNameEasFinal, chkCreateEasFinal.Enabled && chkCreateEasFinal.Checked,radioBtnDasika.Checked);
            bool isEnableCmbNameLineXmVst = ComboBoxEnabledAndVisible(cmbNameLineXmVst, chkCreateLineXmVst.Enabled && chkCreateLineXmVst.Checked,radioBtnDasika.Checked);
            // The forest naming row is also reset by txtDasikaFileAnarthsh_TextChanged, which
            // enables it only in Topografiko mode.
            bool isEnableCmbNameDasika = ComboBoxEnabledAndVisible(cmbNameDasika, chkCreateDasika.Enabled && chkCreateDasika.Checked,radioBtnDasika.Checked);

            // combo boxes only for layers present in the drawing
            foreach (ComboBox cb in groupBox2.Controls.OfType<ComboBox>().Where(x=>x.Tag.ToString()!= "AREAS"))
                cb.Enabled = cb.Enabled && values.Contains((string)cb.Tag);

            #endregion

            #region Distances Panel
            // ENABLE AREAS
            EnableAndVisibleAllInLine(txtNameProthemaAreas, chkDistAREASCAD, chkDistAREAS, isEnableCmbNameAreas, radioBtnDasika.Checked);
            // ENABLE DGM
            EnableAndVisibleAllInLine(txtNameProthemaDgm, chkDistDGMCAD, chkDistDGM, isEnableCmbNameDgmPropFinal,radioBtnDasika.Checked);
            // ENABLE TOPO
            EnableAndVisibleAllInLine(txtNameProthemaTopoProp, chkDistTopoCAD, chkDistTopo, isEnableCmbNameProp, radioBtnDasika.Checked);
            // ENABLE TOPOnew
            EnableAndVisibleAllInLine(txtNameProthemaTopoPropNew, chkDistTopoNewCAD, chkDistTopoNew, isEnableCmbNamePropNew, radioBtnDasika.Checked);
            // ENABLE PST
            EnableAndVisibleAllInLine(txtNameProthemaPst, chkDistPSTCAD, chkDistPST, isEnableCmbNamePST, radioBtnDasika.Checked);
            // ENABLE BLD
            EnableAndVisibleAllInLine(txtNameProthemaBld, chkDistBLDCAD, chkDistBLD, isEnableCmbNameBld, radioBtnDasika.Checked);
            // ENABLE VST
            EnableAndVisibleAllInLine(txtNameProthemaVst, chkDistVstCAD, chkDistVst, isEnableCmbNameVst, radioBtnDasika.Checked);
            // ENABLE VST_FINAL
            EnableAndVisibleAllInLine(txtNameProthemaVstFinal, chkDistVstFinalCAD, chkDistVstFinal, isEnableCmbNameVstFinal, radioBtnDasika.Checked);
            // ENABLE EAS
            EnableAndVisibleAllInLine(txtNameProthemaEas, chkDistEasCAD, chkDistEas, isEnableCmbNameEas, radioBtnDasika.Checked);
            // ENABLE EAS_FINAL
            EnableAndVisibleAllInLine(txtNameProthemaEasFinal, chkDistEasFinalCAD, chkDistEasFinal, isEnableCmbNameEasFinal, radioBtnDasika.Checked);
            // ENABLE LINE_XM_VST
            EnableAndVisibleAllInLine(txtNameProthemaLineXmVst, chkDistLineXmVstCAD, null, isEnableCmbNameLineXmVst, radioBtnDasika.Checked);
            // ENABLE DASIKA
            EnableAndVisibleAllInLine(txtNameProthemaDasika, chkDistDasikaCAD, chkDistDasika, isEnableCmbNameDasika, radioBtnDasika.Checked);
            #endregion

            // The polygon-selection buttons follow their naming combos, so a layer without
            // entities also disables its button.
            selectPstPolysButton.Enabled = cmbNamePST.Enabled;
            selectDgmPolysButton.Enabled = cmbNameDgmPropFinal.Enabled;

            // Recomputes the create boxes after the combos, then CheckOk judges the final state.
            ChangeCheckBoxStatus();

            CheckOk(sender, e);
        }


        /// <summary>
        /// Shared by every chkCreate box that has a handler; it finds the row's combo, prefix box,
        /// optional button and both distance boxes by matching Tag. The combo and text box are used
        /// without a null check, so each such Tag needs both in groupBox2; the AREA_A and AREA_D
        /// boxes have no handler, so they never reach this.
        /// </summary>
        private void ChkCreateProp_CheckedChanged(object sender, EventArgs e)
        {
            CheckBox checkBox = (CheckBox)sender;
            string value = checkBox.Tag.ToString();
            ComboBox comboBox = groupBox2.Controls.OfType<ComboBox>().Where(c => (string)c.Tag == value).FirstOrDefault();
            TextBox textBox = groupBox2.Controls.OfType<TextBox>().Where(c => (string)c.Tag == value).FirstOrDefault();
            Button button = groupBox2.Controls.OfType<Button>().Where(c => (string)c.Tag == value).FirstOrDefault();
            comboBox.Enabled = checkBox.Checked && checkBox.Enabled;

            textBox.Enabled = checkBox.Checked && checkBox.Enabled;
            if (button != null)
                button.Enabled = checkBox.Checked && checkBox.Enabled;

            // Table-distance box: its name contains chkDist but not CAD.
            CheckBox checkBox_dist = groupBox2.Controls.OfType<CheckBox>().Where(c => (string)c.Tag == value && c.Name.Contains("chkDist") && !c.Name.Contains("CAD")).FirstOrDefault();
            if (checkBox_dist != null)
                checkBox_dist.Enabled = checkBox.Checked && checkBox.Enabled;
            // Drawing-distance box: any name containing CAD with the same tag.
            CheckBox checkBox_distCad = groupBox2.Controls.OfType<CheckBox>().Where(c => (string)c.Tag == value && c.Name.Contains("CAD")).FirstOrDefault();
            if (checkBox_distCad != null)
                checkBox_distCad.Enabled = checkBox.Checked && checkBox.Enabled;

            // Revalidates OK, since toggling a create box changes both the "at least one table"
            // rule and which naming combos are checked.
            CheckOk(sender, e);
        }

        /// <summary>
        /// Change Enable for TextBoxes and Checkboxes in Distances box
        /// </summary>
        /// <param name="textBox"></param>
        /// <param name="checkBoxCad"></param>
        /// <param name="checkBoxTable"></param>
        /// <param name="comboboxIsEnabled"></param>
        private void EnableAndVisibleAllInLine(TextBox textBox, CheckBox checkBoxCad, CheckBox checkBoxTable, bool comboboxIsEnabled, bool isDasika)
        {
            // The isDasika flag is passed down, but the helpers set only Enabled from the combo
            // result.
            TextEnabledAndVisible(textBox, comboboxIsEnabled, isDasika);
            CheckBoxEnabledAndVisible(checkBoxCad, comboboxIsEnabled, isDasika);
            // The table-distance box is optional; LINE_XM_VST passes null because it has only a
            // CAD box.
            if (checkBoxTable != null)
                CheckBoxEnabledAndVisible(checkBoxTable, comboboxIsEnabled, isDasika);
        }
        /// <summary>
    /// Change Enable of Textbox
    /// </summary>
    private void TextEnabledAndVisible(TextBox textBox, bool check, bool IsDasika)
        {
        // IsDasika is not read; only Enabled changes.
        textBox.Enabled = check;
    }

    /// <summary>
    /// Change Enable of Combobox
    /// </summary>
    private bool ComboBoxEnabledAndVisible(ComboBox comboBox, bool check, bool IsDasika)
    {
        // Returns Enabled as read back, which equals check; the callers feed this into the prefix
        // and distance controls of the same row.
        comboBox.Enabled = check;
        return comboBox.Enabled;
    }

    /// <summary>
    /// Change Enable of Checkbox
    /// </summary>
    private void CheckBoxEnabledAndVisible(CheckBox checkBox, bool check, bool IsDasika)
    {
        // IsDasika is not read; only Enabled changes.
        checkBox.Enabled = check;
    }

    private void selectPstPolysButton_Click(object sender, EventArgs e)
    {
        // The dialog gets only polygons without the excluded code, so that code never appears for
        // selection.
        frmSelectPolys frm = new frmSelectPolys(selectedPst.Where(x=>x.Code!="ΤΡΥΠΑ").ToList());
        if (frm.ShowDialog() == DialogResult.OK)
        {
            // Replaces the whole list only on OK, and ReturnSelectedPst then filters the returned
            // list by ToBeCreated; on cancel the previous list stays.
            this.selectedPst = frm.ReturnObdevikList;
        }
    }
    private void selectDgmPolysButton_Click(object sender, EventArgs e)
    {
        // The DGM dialog gets only polygons without the excluded code.
        frmSelectPolys frm = new frmSelectPolys(selectedDgm.Where(x=>x.Code!="ΤΡΥΠΑ").ToList());
        if (frm.ShowDialog() == DialogResult.OK)
        {
            // Replaces the DGM list only on OK; on cancel the previous list stays.
            this.selectedDgm = frm.ReturnObdevikList;
        }
    }
    #endregion

    #region Dasikes methods

    /// <summary>
    /// Both shapefile buttons are wired here, and GetShpEncodingAndPath uses the sender to tell
    /// which side was clicked.
    /// </summary>
    private void btnSelectKyrosh_Click(object sender, EventArgs e)
    {
        LoadParametersAndTest(sender);
    }

    private void txtDasikaFileAnarthsh_TextChanged(object sender, EventArgs e)
    {
        // Wired to both path boxes. A button pick sets the path Text, which fires this handler, so
        // a chosen file is tested here as well as by the button's own LoadParametersAndTest call.
        LoadParametersAndTest(sender);

        //handle chkCreateDasika enabling
        TextBox textBox = GetShpEncodingAndPath(sender).Item1;

        // The status label compared below was just set by LoadParametersAndTest, so the forest
        // create box is enabled only for a path that passed the test.
        if (textBox.Text == "")
        {
            chkCreateDasika.Enabled = false;
        }
        else if (textBox == txtDasikaFileAnarthsh && lblDasShpAnaStatus.Text == "Έγκυρο")
        {
            chkCreateDasika.Enabled = true;
        }
        else if (textBox == txtDasikaFileKyrosh && lblDasShpKyrStatus.Text == "Έγκυρο")
        {
            chkCreateDasika.Enabled = true;
        }
        // The forest naming row is editable only in Topografiko mode with the create box both
        // checked and enabled; ChangeCheckBoxStatus then reapplies the mode and path rule to
        // chkCreateDasika.
        cmbNameDasika.Enabled = radioBtnTopografiko.Checked && chkCreateDasika.Checked && chkCreateDasika.Enabled;
        txtNameProthemaDasika.Enabled = cmbNameDasika.Enabled;
        chkDistDasika.Enabled = cmbNameDasika.Enabled;
        chkDistDasikaCAD.Enabled = cmbNameDasika.Enabled;
        ChangeCheckBoxStatus();
    }

    /// <summary>
    /// Wired to both encoding combos; the sender selects which file is retested with the new
    /// encoding.
    /// </summary>
    private void cmbShpEncodingAna_SelectedIndexChanged(object sender, EventArgs e)
    {
        LoadParametersAndTest(sender);
    }

    /// <summary>
    /// Each assignment fires TextChanged, so this also disables chkCreateDasika and sets both
    /// status labels to their not-valid text.
    /// </summary>
    private void btnShapefileClear_Click(object sender, EventArgs e)
    {
        this.txtDasikaFileAnarthsh.Text = "";
        this.txtDasikaFileKyrosh.Text = "";
    }

    private (TextBox, string, string) GetShpEncodingAndPath(object sender)
    {
        // The default is a new text box that is not on the form, so later comparisons with the two
        // path boxes fail when no branch applies or a file dialog is cancelled; the path then
        // stays "", and LoadParametersAndTest changes no label.
        TextBox textBox = new TextBox();
        string shpEncoding = "";
        string filePath = "";

        // An encoding combo or a path box as sender means the current path is retested with that
        // side's selected encoding.
        if (sender == cmbShpEncodingAna || sender == txtDasikaFileAnarthsh)
        {
            textBox = this.txtDasikaFileAnarthsh;
            shpEncoding = cmbShpEncodingAna.SelectedItem.ToString();
            filePath = this.txtDasikaFileAnarthsh.Text;
        }
        else if (sender == cmbShpEncodingKyr || sender == txtDasikaFileKyrosh)
        {
            textBox = this.txtDasikaFileKyrosh;
            shpEncoding = cmbShpEncodingKyr.SelectedItem.ToString();
            filePath = this.txtDasikaFileKyrosh.Text;
        }
        else if (sender == btnSelectAnarthsh)
        {
            // On OK the path box Text is set, which fires txtDasikaFileAnarthsh_TextChanged before
            // this method returns.
            OpenFileDialog openFileDialog = new OpenFileDialog() { Filter = "*.shp|*.shp" };
            if(openFileDialog.ShowDialog() == DialogResult.OK)
            {
                textBox = this.txtDasikaFileAnarthsh;
                this.txtDasikaFileAnarthsh.Text = openFileDialog.FileName;
                filePath = openFileDialog.FileName;
            }
            // The encoding is read even when the dialog was cancelled; with an empty path the
            // caller ignores it.
            shpEncoding = cmbShpEncodingAna.SelectedItem.ToString();

        }
        else if (sender == btnSelectKyrosh)
        {
            // On OK the Kyrosh path box Text is set, which fires its TextChanged before this
            // method returns.
            OpenFileDialog openFileDialog = new OpenFileDialog() { Filter = "*.shp|*.shp" };
            if(openFileDialog.ShowDialog() == DialogResult.OK)
            {
                textBox = this.txtDasikaFileKyrosh;
                this.txtDasikaFileKyrosh.Text = openFileDialog.FileName;
                filePath = openFileDialog.FileName;
            }
            // Read even when the dialog was cancelled, just as on the Anarthsh side.
            shpEncoding = cmbShpEncodingKyr.SelectedItem.ToString();
        }

        return (textBox, shpEncoding, filePath);
    }
    /// <summary>
    /// Tries the given encoding, then windows-1253, utf-8 and ibm737 in that order, stopping at the
    /// first success. It returns the last error text and the encoding of the last attempt. Example:
    /// if the chosen encoding and windows-1253 fail but utf-8 passes, the result carries "utf-8".
    /// </summary>
    private (string, string) TestForAnarthshOrKyrosh(TextBox fileTextBox, string filePath,string shpEncoding="")
    {
        string errorMessage="";
        bool isValid = Dasika.ShpTest(filePath, out errorMessage, shpEncoding);

        if (!isValid)
        {
            shpEncoding = "windows-1253";
            isValid = Dasika.ShpTest(filePath, out errorMessage, shpEncoding);
            if (!isValid)
            {
                shpEncoding = "utf-8";
                isValid = Dasika.ShpTest(filePath, out errorMessage, shpEncoding);
                if (!isValid)
                {
                    shpEncoding = "ibm737";
                    isValid = Dasika.ShpTest(filePath, out errorMessage, shpEncoding);
                }
                if (!isValid)
                    isValid = Dasika.ShpTest(filePath, out errorMessage, shpEncoding);

            }
        }        

        // After every attempt fails, the matching status label gets the not-valid text.
        if (!isValid)
        {
            if (fileTextBox == txtDasikaFileAnarthsh)
            {
                lblDasShpAnaStatus.Text = "Μη έγκυρο";
            } 
            else if(fileTextBox == txtDasikaFileKyrosh)
            {
                lblDasShpKyrStatus.Text = "Μη έγκυρο";
            }
            return (errorMessage, shpEncoding);
        } 

        // Success sets the valid text, which txtDasikaFileAnarthsh_TextChanged compares when
        // deciding whether the forest create box may be enabled.
        if (fileTextBox == txtDasikaFileAnarthsh)
        {
            lblDasShpAnaStatus.Text = "Έγκυρο";
        }
        else if (fileTextBox == txtDasikaFileKyrosh)
        {
            lblDasShpKyrStatus.Text = "Έγκυρο";
        }
        return (errorMessage, shpEncoding);
    }

    /// <summary>
    /// Gets the file box, encoding and path for the sender, then tests a non-empty path or marks an
    /// empty one as not valid.
    /// </summary>
    private void LoadParametersAndTest(object sender)
    {
        (TextBox textBox, string shpEncoding, string filePath) = GetShpEncodingAndPath(sender);
        if (filePath != "")
        {
            (string errorMessage, string testedEncoding) = TestForAnarthshOrKyrosh(textBox, filePath, shpEncoding);

            // Any non-empty error text is shown, whichever attempt produced it.
            if (errorMessage != "")
            {
                MessageBox.Show(errorMessage, "", MessageBoxButtons.OK, MessageBoxIcon.Asterisk);
            }
            // Writes the encoding that was tested last back to the matching combo; that can raise
            // SelectedIndexChanged and repeat the test with that encoding.
            if (textBox == txtDasikaFileAnarthsh)
                cmbShpEncodingAna.SelectedItem = testedEncoding;
            else if(textBox == txtDasikaFileKyrosh)
                cmbShpEncodingKyr.SelectedItem = testedEncoding;

        } else
        {
            // An empty path marks only the side of the matching box; a cancelled dialog matches
            // neither box, so no label changes.
            if (textBox == txtDasikaFileAnarthsh)
            {
                lblDasShpAnaStatus.Text = "Μη έγκυρο";
            }
            else if (textBox == txtDasikaFileKyrosh)
            {
                lblDasShpKyrStatus.Text = "Μη έγκυρο";
            }
        }
    }

    #endregion

    #region Excel Info
    /// <summary>
    /// The chosen path goes into the read-only box only on OK; a cancel keeps the previous path.
    /// </summary>
    private void BtnSelectExcelSaveFileName_Click(object sender, EventArgs e)
    {
        SaveFileDialog sf = new SaveFileDialog()
        {
            Filter = "excel files (*.xlsx)|*.xlsx",
            Title = "Παρακαλώ επιλέξτε αρχείο",
            CheckPathExists = true,
            AddExtension = true
        };
        if (sf.ShowDialog() == DialogResult.OK)
        {
            txbExcelSaveFileName.Text = sf.FileName;
        }
    }
    /// <summary>
    /// Export needs a non-blank path and an enabled path box, and that box's Enabled follows
    /// chkCreateExcelFile.
    /// </summary>
    public bool ExportToExcel { get => (!string.IsNullOrEmpty(this.ExcelSaveFile) && this.txbExcelSaveFileName.Enabled); }
    public string ExcelSaveFile => txbExcelSaveFileName.Text.Trim();
    /// <summary>
    /// The designer limits the value to 1 to 4, with 1 as the default.
    /// </summary>
    public int NumberOfDecimals => (int)nudNumberOfDecimals.Value;
    
    /// <summary>
    /// Sets every control on the Excel tab to the checkbox state; Load calls it too, so the
    /// restored state is applied.
    /// </summary>
    private void chkCreateExcelFile_CheckedChanged(object sender, EventArgs e)
    {
        if(!chkCreateExcelFile.Checked)
        {
            foreach(var item in tbpExcelInfo.Controls)
            {
                ((Control)item).Enabled = false;
            }
        } else
        {
            foreach (var item in tbpExcelInfo.Controls)
            {
                ((Control)item).Enabled = true;
            }
        }
    }
    #endregion

    /// <summary>
    /// Lets only digits and control keys into the scale box, and the designer turns shortcuts off
    /// to block paste. The text may still be empty, which CheckOk rejects.
    /// </summary>
    private void txtScaleInt_KeyPress(object sender, KeyPressEventArgs e)
    {
        if (!char.IsControl(e.KeyChar) && !char.IsDigit(e.KeyChar))
        {
                e.Handled = true;
        }
    }

    #region Windows Form Designer generated code

    /// <summary>
    /// Creates and lays out the controls. Each naming row shares a Tag across its combo, prefix
    /// box, distance boxes and create box, and event handlers depend on that Tag. Numeric fields
    /// and most combos raise CheckOk on change. Defaults include scale 50, text height 0.003 and
    /// distance width 0.040. radioBtnDasika, chkCreateAreaA and chkCreateAreaD get no event
    /// handler.
    /// </summary>
    private void InitializeComponent()
    {
        this.cmbPolylineDirectionCB = new System.Windows.Forms.ComboBox();
        this.lblTableTextHeight = new System.Windows.Forms.Label();
        this.lblRowHeight = new System.Windows.Forms.Label();
        this.lblBlockRefHeight = new System.Windows.Forms.Label();
        this.lblOffsetValue = new System.Windows.Forms.Label();
        this.lblPolylineDirection = new System.Windows.Forms.Label();
        this.txtTableTextHeight = new System.Windows.Forms.TextBox();
        this.txtRowHeight = new System.Windows.Forms.TextBox();
        this.txtBlockRefHeight = new System.Windows.Forms.TextBox();
        this.txtOffsetValue = new System.Windows.Forms.TextBox();
        this.cmbNameProp = new System.Windows.Forms.ComboBox();
        this.lblNameProp = new System.Windows.Forms.Label();
        this.lblNamePst = new System.Windows.Forms.Label();
        this.cmbNamePST = new System.Windows.Forms.ComboBox();
        this.lblCoordsCol3Width = new System.Windows.Forms.Label();
        this.lblCoordsCol2Width = new System.Windows.Forms.Label();
        this.lblCoordsCol1Width = new System.Windows.Forms.Label();
        this.txtCoordsCol3Width = new System.Windows.Forms.TextBox();
        this.txtCoordsCol2Width = new System.Windows.Forms.TextBox();
        this.txtCoordsCol1Width = new System.Windows.Forms.TextBox();
        this.lblAreasCol3Width = new System.Windows.Forms.Label();
        this.txtAreasCol3Width = new System.Windows.Forms.TextBox();
        this.lblAreasCol2Width = new System.Windows.Forms.Label();
        this.txtAreasCol2Width = new System.Windows.Forms.TextBox();
        this.lblAreasCol1Width = new System.Windows.Forms.Label();
        this.txtAreasCol1Width = new System.Windows.Forms.TextBox();
        this.radioBtnTopografiko = new System.Windows.Forms.RadioButton();
        this.radioBtnPraksi = new System.Windows.Forms.RadioButton();
        this.radioBtnGeometrikiMetavoli = new System.Windows.Forms.RadioButton();
        this.lblDiorCol5Width = new System.Windows.Forms.Label();
        this.lblDiorCol4Width = new System.Windows.Forms.Label();
        this.lblDiorCol3Width = new System.Windows.Forms.Label();
        this.lblDiorCol2Width = new System.Windows.Forms.Label();
        this.lblDiorCol1Width = new System.Windows.Forms.Label();
        this.txtDiorCol5Width = new System.Windows.Forms.TextBox();
        this.txtDiorCol4Width = new System.Windows.Forms.TextBox();
        this.txtDiorCol3Width = new System.Windows.Forms.TextBox();
        this.txtDiorCol2Width = new System.Windows.Forms.TextBox();
        this.txtDiorCol1Width = new System.Windows.Forms.TextBox();
        this.lblPolyDirection = new System.Windows.Forms.Label();
        this.lblNameDGM = new System.Windows.Forms.Label();
        this.cmbNameDgmPropFinal = new System.Windows.Forms.ComboBox();
        this.groupBox1 = new System.Windows.Forms.GroupBox();
        this.radioBtnDasika = new System.Windows.Forms.RadioButton();
        this.chkIsAtKtima = new System.Windows.Forms.CheckBox();
        this.groupBox2 = new System.Windows.Forms.GroupBox();
        this.chkCreateAreaA = new System.Windows.Forms.CheckBox();
        this.chkCreateAreaD = new System.Windows.Forms.CheckBox();
        this.chkDistDasikaCAD = new System.Windows.Forms.CheckBox();
        this.chkDistDasika = new System.Windows.Forms.CheckBox();
        this.chkCreateDasika = new System.Windows.Forms.CheckBox();
        this.txtNameProthemaDasika = new System.Windows.Forms.TextBox();
        this.cmbNameDasika = new System.Windows.Forms.ComboBox();
        this.lblNameDasika = new System.Windows.Forms.Label();
        this.selectDgmPolysButton = new System.Windows.Forms.Button();
        this.selectPstPolysButton = new System.Windows.Forms.Button();
        this.chkDistLineXmVstCAD = new System.Windows.Forms.CheckBox();
        this.chkDistEasFinalCAD = new System.Windows.Forms.CheckBox();
        this.chkDistEasCAD = new System.Windows.Forms.CheckBox();
        this.chkDistVstFinalCAD = new System.Windows.Forms.CheckBox();
        this.chkDistVstCAD = new System.Windows.Forms.CheckBox();
        this.chkDistTopoNewCAD = new System.Windows.Forms.CheckBox();
        this.chkDistPSTCAD = new System.Windows.Forms.CheckBox();
        this.chkDistAREASCAD = new System.Windows.Forms.CheckBox();
        this.chkDistBLDCAD = new System.Windows.Forms.CheckBox();
        this.chkDistTopoCAD = new System.Windows.Forms.CheckBox();
        this.chkDistDGMCAD = new System.Windows.Forms.CheckBox();
        this.label2 = new System.Windows.Forms.Label();
        this.chkDistEasFinal = new System.Windows.Forms.CheckBox();
        this.chkDistEas = new System.Windows.Forms.CheckBox();
        this.chkDistVstFinal = new System.Windows.Forms.CheckBox();
        this.chkDistVst = new System.Windows.Forms.CheckBox();
        this.chkDistTopoNew = new System.Windows.Forms.CheckBox();
        this.chkDistPST = new System.Windows.Forms.CheckBox();
        this.chkDistAREAS = new System.Windows.Forms.CheckBox();
        this.chkDistBLD = new System.Windows.Forms.CheckBox();
        this.chkDistTopo = new System.Windows.Forms.CheckBox();
        this.chkDistDGM = new System.Windows.Forms.CheckBox();
        this.label1 = new System.Windows.Forms.Label();
        this.lblLayerNameType = new System.Windows.Forms.Label();
        this.lblLayerName = new System.Windows.Forms.Label();
        this.chkCreateLineXmVst = new System.Windows.Forms.CheckBox();
        this.chkCreateEasFinal = new System.Windows.Forms.CheckBox();
        this.chkCreateEas = new System.Windows.Forms.CheckBox();
        this.chkCreateVstFinal = new System.Windows.Forms.CheckBox();
        this.chkCreateVst = new System.Windows.Forms.CheckBox();
        this.chkCreateBld = new System.Windows.Forms.CheckBox();
        this.chkCreateDgm = new System.Windows.Forms.CheckBox();
        this.chkCreatePst = new System.Windows.Forms.CheckBox();
        this.chkCreatePropNew = new System.Windows.Forms.CheckBox();
        this.chkCreateProp = new System.Windows.Forms.CheckBox();
        this.lblToBeCreated = new System.Windows.Forms.Label();
        this.txtNameProthemaLineXmVst = new System.Windows.Forms.TextBox();
        this.txtNameProthemaEasFinal = new System.Windows.Forms.TextBox();
        this.txtNameProthemaEas = new System.Windows.Forms.TextBox();
        this.txtNameProthemaVstFinal = new System.Windows.Forms.TextBox();
        this.txtNameProthemaVst = new System.Windows.Forms.TextBox();
        this.txtNameProthemaBld = new System.Windows.Forms.TextBox();
        this.txtNameProthemaAreas = new System.Windows.Forms.TextBox();
        this.txtNameProthemaDgm = new System.Windows.Forms.TextBox();
        this.txtNameProthemaPst = new System.Windows.Forms.TextBox();
        this.txtNameProthemaTopoPropNew = new System.Windows.Forms.TextBox();
        this.cmbNameLineXmVst = new System.Windows.Forms.ComboBox();
        this.lblNameLineXmVst = new System.Windows.Forms.Label();
        this.cmbNameEasFinal = new System.Windows.Forms.ComboBox();
        this.lblNameEasFinal = new System.Windows.Forms.Label();
        this.cmbNameEas = new System.Windows.Forms.ComboBox();
        this.lblNameEas = new System.Windows.Forms.Label();
        this.cmbNameVstFinal = new System.Windows.Forms.ComboBox();
        this.lblNameVstFinal = new System.Windows.Forms.Label();
        this.cmbNameVst = new System.Windows.Forms.ComboBox();
        this.lblNameVst = new System.Windows.Forms.Label();
        this.cmbNamePropNew = new System.Windows.Forms.ComboBox();
        this.lblNamePropNew = new System.Windows.Forms.Label();
        this.txtNameProthemaTopoProp = new System.Windows.Forms.TextBox();
        this.lblNameProthema = new System.Windows.Forms.Label();
        this.cmbNameBld = new System.Windows.Forms.ComboBox();
        this.lblNameBld = new System.Windows.Forms.Label();
        this.cmbNameAreas = new System.Windows.Forms.ComboBox();
        this.lblNameAreas = new System.Windows.Forms.Label();
        this.groupBox3 = new System.Windows.Forms.GroupBox();
        this.cmbDecimalNumForAreas = new System.Windows.Forms.ComboBox();
        this.lblDecimalNumForAreas = new System.Windows.Forms.Label();
        this.cmbDecimalNumForDist = new System.Windows.Forms.ComboBox();
        this.lblDecimalNumForDist = new System.Windows.Forms.Label();
        this.label5 = new System.Windows.Forms.Label();
        this.txtScaleInt = new System.Windows.Forms.TextBox();
        this.txtDimHeight = new System.Windows.Forms.TextBox();
        this.lblDimHeight = new System.Windows.Forms.Label();
        this.chkCreateExcelFile = new System.Windows.Forms.CheckBox();
        this.chkWriteOrNo = new System.Windows.Forms.CheckBox();
        this.txtTableMaxHeight = new System.Windows.Forms.TextBox();
        this.lblTableMaxHeight = new System.Windows.Forms.Label();
        this.cmbDecimalNum = new System.Windows.Forms.ComboBox();
        this.lblDecimalNum = new System.Windows.Forms.Label();
        this.chkCreateCoordFile = new System.Windows.Forms.CheckBox();
        this.lblScale = new System.Windows.Forms.Label();
        this.pnlCoords = new System.Windows.Forms.GroupBox();
        this.pnlDists = new System.Windows.Forms.GroupBox();
        this.label4 = new System.Windows.Forms.Label();
        this.txtDistWidth = new System.Windows.Forms.TextBox();
        this.pnlAreas = new System.Windows.Forms.GroupBox();
        this.pnlDiorthosi = new System.Windows.Forms.GroupBox();
        this.tabControl1 = new System.Windows.Forms.TabControl();
        this.tabPageGeneralSettings = new System.Windows.Forms.TabPage();
        this.tabPageNameTypes = new System.Windows.Forms.TabPage();
        this.tabPageTableSettings = new System.Windows.Forms.TabPage();
        this.tabPageDasika = new System.Windows.Forms.TabPage();
        this.lblDasShpKyrStatus = new System.Windows.Forms.Label();
        this.lblDasShpAnaStatus = new System.Windows.Forms.Label();
        this.lblShpEncodingKyr = new System.Windows.Forms.Label();
        this.cmbShpEncodingKyr = new System.Windows.Forms.ComboBox();
        this.lblShpEncodingAna = new System.Windows.Forms.Label();
        this.cmbShpEncodingAna = new System.Windows.Forms.ComboBox();
        this.btnShapefileClear = new System.Windows.Forms.Button();
        this.txtDasikaFileKyrosh = new System.Windows.Forms.TextBox();
        this.txtDasikaFileAnarthsh = new System.Windows.Forms.TextBox();
        this.chkCreateDeclaration = new System.Windows.Forms.CheckBox();
        this.chkCreateDasikaResults = new System.Windows.Forms.CheckBox();
        this.label3 = new System.Windows.Forms.Label();
        this.txtDasikaTolerance = new System.Windows.Forms.TextBox();
        this.btnSelectKyrosh = new System.Windows.Forms.Button();
        this.btnSelectAnarthsh = new System.Windows.Forms.Button();
        this.tbpExcelInfo = new System.Windows.Forms.TabPage();
        this.lblNumberOfDecimals = new System.Windows.Forms.Label();
        this.nudNumberOfDecimals = new System.Windows.Forms.NumericUpDown();
        this.lblExcelSaveFileName = new System.Windows.Forms.Label();
        this.txbExcelSaveFileName = new System.Windows.Forms.TextBox();
        this.btnSelectExcelSaveFileName = new System.Windows.Forms.Button();
        this.noButton = new System.Windows.Forms.Button();
        this.yesButton = new System.Windows.Forms.Button();
        this.groupBox1.SuspendLayout();
        this.groupBox2.SuspendLayout();
        this.groupBox3.SuspendLayout();
        this.pnlCoords.SuspendLayout();
        this.pnlDists.SuspendLayout();
        this.pnlAreas.SuspendLayout();
        this.pnlDiorthosi.SuspendLayout();
        this.tabControl1.SuspendLayout();
        this.tabPageGeneralSettings.SuspendLayout();
        this.tabPageNameTypes.SuspendLayout();
        this.tabPageTableSettings.SuspendLayout();
        this.tabPageDasika.SuspendLayout();
        this.tbpExcelInfo.SuspendLayout();
        ((System.ComponentModel.ISupportInitialize)(this.nudNumberOfDecimals)).BeginInit();
        this.SuspendLayout();
        // 
        // cmbPolylineDirectionCB
        // 
        this.cmbPolylineDirectionCB.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
        this.cmbPolylineDirectionCB.DisplayMember = "CW";
        this.cmbPolylineDirectionCB.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbPolylineDirectionCB.FormattingEnabled = true;
        this.cmbPolylineDirectionCB.Items.AddRange(new object[] { "CW", "CCW" });
        this.cmbPolylineDirectionCB.Location = new System.Drawing.Point(224, 305);
        this.cmbPolylineDirectionCB.Name = "cmbPolylineDirectionCB";
        this.cmbPolylineDirectionCB.Size = new System.Drawing.Size(460, 21);
        this.cmbPolylineDirectionCB.TabIndex = 5;
        this.cmbPolylineDirectionCB.SelectedIndexChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblTableTextHeight
        // 
        this.lblTableTextHeight.AutoSize = true;
        this.lblTableTextHeight.Location = new System.Drawing.Point(11, 25);
        this.lblTableTextHeight.Name = "lblTableTextHeight";
        this.lblTableTextHeight.Size = new System.Drawing.Size(145, 13);
        this.lblTableTextHeight.TabIndex = 6;
        this.lblTableTextHeight.Text = "Ύψος χαρακτήρων πίνακα :";
        // 
        // lblRowHeight
        // 
        this.lblRowHeight.AutoSize = true;
        this.lblRowHeight.Location = new System.Drawing.Point(11, 50);
        this.lblRowHeight.Name = "lblRowHeight";
        this.lblRowHeight.Size = new System.Drawing.Size(127, 13);
        this.lblRowHeight.TabIndex = 7;
        this.lblRowHeight.Text = "Ύψος γραμμών πίνακα :";
        // 
        // lblBlockRefHeight
        // 
        this.lblBlockRefHeight.AutoSize = true;
        this.lblBlockRefHeight.Location = new System.Drawing.Point(11, 76);
        this.lblBlockRefHeight.Name = "lblBlockRefHeight";
        this.lblBlockRefHeight.Size = new System.Drawing.Size(167, 13);
        this.lblBlockRefHeight.TabIndex = 9;
        this.lblBlockRefHeight.Text = "Ύψος χαρακτήρων στο σχέδιο :";
        // 
        // lblOffsetValue
        // 
        this.lblOffsetValue.AutoSize = true;
        this.lblOffsetValue.Location = new System.Drawing.Point(11, 102);
        this.lblOffsetValue.Name = "lblOffsetValue";
        this.lblOffsetValue.Size = new System.Drawing.Size(207, 13);
        this.lblOffsetValue.TabIndex = 10;
        this.lblOffsetValue.Text = "Απόσταση χαρακτήρων από τα σημεία :";
        // 
        // lblPolylineDirection
        // 
        this.lblPolylineDirection.AutoSize = true;
        this.lblPolylineDirection.Location = new System.Drawing.Point(14, 124);
        this.lblPolylineDirection.Name = "lblPolylineDirection";
        this.lblPolylineDirection.Size = new System.Drawing.Size(10, 13);
        this.lblPolylineDirection.TabIndex = 11;
        this.lblPolylineDirection.Text = " ";
        // 
        // txtTableTextHeight
        // 
        this.txtTableTextHeight.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
        this.txtTableTextHeight.Location = new System.Drawing.Point(224, 22);
        this.txtTableTextHeight.Name = "txtTableTextHeight";
        this.txtTableTextHeight.Size = new System.Drawing.Size(460, 20);
        this.txtTableTextHeight.TabIndex = 0;
        this.txtTableTextHeight.Text = "0.003";
        this.txtTableTextHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtTableTextHeight.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // txtRowHeight
        // 
        this.txtRowHeight.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
        this.txtRowHeight.Location = new System.Drawing.Point(224, 47);
        this.txtRowHeight.Name = "txtRowHeight";
        this.txtRowHeight.Size = new System.Drawing.Size(460, 20);
        this.txtRowHeight.TabIndex = 1;
        this.txtRowHeight.Text = "0.009";
        this.txtRowHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtRowHeight.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // txtBlockRefHeight
        // 
        this.txtBlockRefHeight.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
        this.txtBlockRefHeight.Location = new System.Drawing.Point(224, 73);
        this.txtBlockRefHeight.Name = "txtBlockRefHeight";
        this.txtBlockRefHeight.Size = new System.Drawing.Size(460, 20);
        this.txtBlockRefHeight.TabIndex = 3;
        this.txtBlockRefHeight.Text = "0.002";
        this.txtBlockRefHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtBlockRefHeight.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // txtOffsetValue
        // 
        this.txtOffsetValue.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
        this.txtOffsetValue.Location = new System.Drawing.Point(224, 99);
        this.txtOffsetValue.Name = "txtOffsetValue";
        this.txtOffsetValue.Size = new System.Drawing.Size(460, 20);
        this.txtOffsetValue.TabIndex = 4;
        this.txtOffsetValue.Text = "0.004";
        this.txtOffsetValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtOffsetValue.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // cmbNameProp
        // 
        this.cmbNameProp.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbNameProp.Enabled = false;
        this.cmbNameProp.FormattingEnabled = true;
        this.cmbNameProp.Items.AddRange(new object[] { "Alpha", "alpha", "Number" });
        this.cmbNameProp.Location = new System.Drawing.Point(123, 62);
        this.cmbNameProp.Name = "cmbNameProp";
        this.cmbNameProp.Size = new System.Drawing.Size(90, 21);
        this.cmbNameProp.TabIndex = 0;
        this.cmbNameProp.Tag = "TOPO_PROP";
        this.cmbNameProp.SelectedIndexChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblNameProp
        // 
        this.lblNameProp.AutoSize = true;
        this.lblNameProp.Location = new System.Drawing.Point(6, 65);
        this.lblNameProp.Name = "lblNameProp";
        this.lblNameProp.Size = new System.Drawing.Size(73, 13);
        this.lblNameProp.TabIndex = 1;
        this.lblNameProp.Text = "TOPO_PROP";
        // 
        // lblNamePst
        // 
        this.lblNamePst.AutoSize = true;
        this.lblNamePst.Location = new System.Drawing.Point(6, 119);
        this.lblNamePst.Name = "lblNamePst";
        this.lblNamePst.Size = new System.Drawing.Size(62, 13);
        this.lblNamePst.TabIndex = 3;
        this.lblNamePst.Text = "PST_KAEK";
        // 
        // cmbNamePST
        // 
        this.cmbNamePST.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbNamePST.Enabled = false;
        this.cmbNamePST.FormattingEnabled = true;
        this.cmbNamePST.Items.AddRange(new object[] { "Alpha", "alpha", "Number" });
        this.cmbNamePST.Location = new System.Drawing.Point(123, 116);
        this.cmbNamePST.Name = "cmbNamePST";
        this.cmbNamePST.Size = new System.Drawing.Size(90, 21);
        this.cmbNamePST.TabIndex = 2;
        this.cmbNamePST.Tag = "PST_KAEK";
        this.cmbNamePST.SelectedIndexChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblCoordsCol3Width
        // 
        this.lblCoordsCol3Width.AutoSize = true;
        this.lblCoordsCol3Width.Location = new System.Drawing.Point(8, 85);
        this.lblCoordsCol3Width.Name = "lblCoordsCol3Width";
        this.lblCoordsCol3Width.Size = new System.Drawing.Size(93, 13);
        this.lblCoordsCol3Width.TabIndex = 21;
        this.lblCoordsCol3Width.Text = "Πλάτος στήλης Y";
        // 
        // lblCoordsCol2Width
        // 
        this.lblCoordsCol2Width.AutoSize = true;
        this.lblCoordsCol2Width.Location = new System.Drawing.Point(8, 58);
        this.lblCoordsCol2Width.Name = "lblCoordsCol2Width";
        this.lblCoordsCol2Width.Size = new System.Drawing.Size(93, 13);
        this.lblCoordsCol2Width.TabIndex = 20;
        this.lblCoordsCol2Width.Text = "Πλάτος στήλης Χ";
        // 
        // lblCoordsCol1Width
        // 
        this.lblCoordsCol1Width.AutoSize = true;
        this.lblCoordsCol1Width.Location = new System.Drawing.Point(8, 31);
        this.lblCoordsCol1Width.Name = "lblCoordsCol1Width";
        this.lblCoordsCol1Width.Size = new System.Drawing.Size(128, 13);
        this.lblCoordsCol1Width.TabIndex = 19;
        this.lblCoordsCol1Width.Text = "Πλάτος στήλης σημείων";
        // 
        // txtCoordsCol3Width
        // 
        this.txtCoordsCol3Width.Location = new System.Drawing.Point(191, 82);
        this.txtCoordsCol3Width.Name = "txtCoordsCol3Width";
        this.txtCoordsCol3Width.Size = new System.Drawing.Size(49, 20);
        this.txtCoordsCol3Width.TabIndex = 3;
        this.txtCoordsCol3Width.Text = "0.040";
        this.txtCoordsCol3Width.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtCoordsCol3Width.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // txtCoordsCol2Width
        // 
        this.txtCoordsCol2Width.Location = new System.Drawing.Point(191, 55);
        this.txtCoordsCol2Width.Name = "txtCoordsCol2Width";
        this.txtCoordsCol2Width.Size = new System.Drawing.Size(49, 20);
        this.txtCoordsCol2Width.TabIndex = 2;
        this.txtCoordsCol2Width.Text = "0.040";
        this.txtCoordsCol2Width.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtCoordsCol2Width.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // txtCoordsCol1Width
        // 
        this.txtCoordsCol1Width.Location = new System.Drawing.Point(191, 28);
        this.txtCoordsCol1Width.Name = "txtCoordsCol1Width";
        this.txtCoordsCol1Width.Size = new System.Drawing.Size(49, 20);
        this.txtCoordsCol1Width.TabIndex = 1;
        this.txtCoordsCol1Width.Text = "0.030";
        this.txtCoordsCol1Width.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtCoordsCol1Width.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblAreasCol3Width
        // 
        this.lblAreasCol3Width.AutoSize = true;
        this.lblAreasCol3Width.Location = new System.Drawing.Point(6, 90);
        this.lblAreasCol3Width.Name = "lblAreasCol3Width";
        this.lblAreasCol3Width.Size = new System.Drawing.Size(169, 13);
        this.lblAreasCol3Width.TabIndex = 24;
        this.lblAreasCol3Width.Text = "Πλάτος στήλης Τελικού Εμβαδού";
        // 
        // txtAreasCol3Width
        // 
        this.txtAreasCol3Width.Location = new System.Drawing.Point(183, 87);
        this.txtAreasCol3Width.Name = "txtAreasCol3Width";
        this.txtAreasCol3Width.Size = new System.Drawing.Size(46, 20);
        this.txtAreasCol3Width.TabIndex = 3;
        this.txtAreasCol3Width.Text = "0.060";
        this.txtAreasCol3Width.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtAreasCol3Width.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblAreasCol2Width
        // 
        this.lblAreasCol2Width.AutoSize = true;
        this.lblAreasCol2Width.Location = new System.Drawing.Point(6, 63);
        this.lblAreasCol2Width.Name = "lblAreasCol2Width";
        this.lblAreasCol2Width.Size = new System.Drawing.Size(171, 13);
        this.lblAreasCol2Width.TabIndex = 23;
        this.lblAreasCol2Width.Text = "Πλάτος στήλης Αρχικού Εμβαδού";
        // 
        // txtAreasCol2Width
        // 
        this.txtAreasCol2Width.Location = new System.Drawing.Point(183, 60);
        this.txtAreasCol2Width.Name = "txtAreasCol2Width";
        this.txtAreasCol2Width.Size = new System.Drawing.Size(46, 20);
        this.txtAreasCol2Width.TabIndex = 2;
        this.txtAreasCol2Width.Text = "0.040";
        this.txtAreasCol2Width.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtAreasCol2Width.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblAreasCol1Width
        // 
        this.lblAreasCol1Width.AutoSize = true;
        this.lblAreasCol1Width.Location = new System.Drawing.Point(6, 36);
        this.lblAreasCol1Width.Name = "lblAreasCol1Width";
        this.lblAreasCol1Width.Size = new System.Drawing.Size(114, 13);
        this.lblAreasCol1Width.TabIndex = 22;
        this.lblAreasCol1Width.Text = "Πλάτος στήλης KAEK";
        // 
        // txtAreasCol1Width
        // 
        this.txtAreasCol1Width.Location = new System.Drawing.Point(183, 33);
        this.txtAreasCol1Width.Name = "txtAreasCol1Width";
        this.txtAreasCol1Width.Size = new System.Drawing.Size(46, 20);
        this.txtAreasCol1Width.TabIndex = 1;
        this.txtAreasCol1Width.Text = "0.060";
        this.txtAreasCol1Width.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtAreasCol1Width.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // radioBtnTopografiko
        // 
        this.radioBtnTopografiko.AutoSize = true;
        this.radioBtnTopografiko.Checked = true;
        this.radioBtnTopografiko.Location = new System.Drawing.Point(6, 19);
        this.radioBtnTopografiko.Name = "radioBtnTopografiko";
        this.radioBtnTopografiko.Size = new System.Drawing.Size(90, 17);
        this.radioBtnTopografiko.TabIndex = 15;
        this.radioBtnTopografiko.TabStop = true;
        this.radioBtnTopografiko.Text = "Τοπογραφικό";
        this.radioBtnTopografiko.UseVisualStyleBackColor = true;
        this.radioBtnTopografiko.CheckedChanged += new System.EventHandler(this.radioBtnTopografiko_CheckedChanged);
        // 
        // radioBtnPraksi
        // 
        this.radioBtnPraksi.AutoSize = true;
        this.radioBtnPraksi.Location = new System.Drawing.Point(6, 65);
        this.radioBtnPraksi.Name = "radioBtnPraksi";
        this.radioBtnPraksi.Size = new System.Drawing.Size(86, 17);
        this.radioBtnPraksi.TabIndex = 16;
        this.radioBtnPraksi.Text = "ΔΓΜ Πράξης";
        this.radioBtnPraksi.UseVisualStyleBackColor = true;
        this.radioBtnPraksi.CheckedChanged += new System.EventHandler(this.radioBtnTopografiko_CheckedChanged);
        // 
        // radioBtnGeometrikiMetavoli
        // 
        this.radioBtnGeometrikiMetavoli.AutoSize = true;
        this.radioBtnGeometrikiMetavoli.Location = new System.Drawing.Point(6, 91);
        this.radioBtnGeometrikiMetavoli.Name = "radioBtnGeometrikiMetavoli";
        this.radioBtnGeometrikiMetavoli.Size = new System.Drawing.Size(176, 17);
        this.radioBtnGeometrikiMetavoli.TabIndex = 17;
        this.radioBtnGeometrikiMetavoli.Text = "ΔΓΜ Γεωμετρικών Μεταβολών";
        this.radioBtnGeometrikiMetavoli.UseVisualStyleBackColor = true;
        this.radioBtnGeometrikiMetavoli.CheckedChanged += new System.EventHandler(this.radioBtnTopografiko_CheckedChanged);
        // 
        // lblDiorCol5Width
        // 
        this.lblDiorCol5Width.AutoSize = true;
        this.lblDiorCol5Width.Location = new System.Drawing.Point(11, 145);
        this.lblDiorCol5Width.Name = "lblDiorCol5Width";
        this.lblDiorCol5Width.Size = new System.Drawing.Size(151, 13);
        this.lblDiorCol5Width.TabIndex = 29;
        this.lblDiorCol5Width.Text = "Πλάτος στήλης Τελικού ΚΑΕΚ";
        // 
        // lblDiorCol4Width
        // 
        this.lblDiorCol4Width.AutoSize = true;
        this.lblDiorCol4Width.Location = new System.Drawing.Point(11, 118);
        this.lblDiorCol4Width.Name = "lblDiorCol4Width";
        this.lblDiorCol4Width.Size = new System.Drawing.Size(153, 13);
        this.lblDiorCol4Width.TabIndex = 28;
        this.lblDiorCol4Width.Text = "Πλάτος στήλης Αρχικού ΚΑΕΚ";
        // 
        // lblDiorCol3Width
        // 
        this.lblDiorCol3Width.AutoSize = true;
        this.lblDiorCol3Width.Location = new System.Drawing.Point(11, 93);
        this.lblDiorCol3Width.Name = "lblDiorCol3Width";
        this.lblDiorCol3Width.Size = new System.Drawing.Size(129, 13);
        this.lblDiorCol3Width.TabIndex = 27;
        this.lblDiorCol3Width.Text = "Πλάτος στήλης Εμβαδού";
        // 
        // lblDiorCol2Width
        // 
        this.lblDiorCol2Width.AutoSize = true;
        this.lblDiorCol2Width.Location = new System.Drawing.Point(11, 66);
        this.lblDiorCol2Width.Name = "lblDiorCol2Width";
        this.lblDiorCol2Width.Size = new System.Drawing.Size(141, 13);
        this.lblDiorCol2Width.TabIndex = 26;
        this.lblDiorCol2Width.Text = "Πλάτος στήλης Περιγραφή";
        // 
        // lblDiorCol1Width
        // 
        this.lblDiorCol1Width.AutoSize = true;
        this.lblDiorCol1Width.Location = new System.Drawing.Point(11, 39);
        this.lblDiorCol1Width.Name = "lblDiorCol1Width";
        this.lblDiorCol1Width.Size = new System.Drawing.Size(117, 13);
        this.lblDiorCol1Width.TabIndex = 25;
        this.lblDiorCol1Width.Text = "Πλάτος στήλης Τμήμα";
        // 
        // txtDiorCol5Width
        // 
        this.txtDiorCol5Width.Location = new System.Drawing.Point(173, 142);
        this.txtDiorCol5Width.Name = "txtDiorCol5Width";
        this.txtDiorCol5Width.Size = new System.Drawing.Size(51, 20);
        this.txtDiorCol5Width.TabIndex = 5;
        this.txtDiorCol5Width.Text = "0.045";
        this.txtDiorCol5Width.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtDiorCol5Width.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // txtDiorCol4Width
        // 
        this.txtDiorCol4Width.Location = new System.Drawing.Point(173, 116);
        this.txtDiorCol4Width.Name = "txtDiorCol4Width";
        this.txtDiorCol4Width.Size = new System.Drawing.Size(51, 20);
        this.txtDiorCol4Width.TabIndex = 4;
        this.txtDiorCol4Width.Text = "0.045";
        this.txtDiorCol4Width.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtDiorCol4Width.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // txtDiorCol3Width
        // 
        this.txtDiorCol3Width.Location = new System.Drawing.Point(173, 90);
        this.txtDiorCol3Width.Name = "txtDiorCol3Width";
        this.txtDiorCol3Width.Size = new System.Drawing.Size(51, 20);
        this.txtDiorCol3Width.TabIndex = 3;
        this.txtDiorCol3Width.Text = "0.040";
        this.txtDiorCol3Width.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtDiorCol3Width.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // txtDiorCol2Width
        // 
        this.txtDiorCol2Width.Location = new System.Drawing.Point(173, 63);
        this.txtDiorCol2Width.Name = "txtDiorCol2Width";
        this.txtDiorCol2Width.Size = new System.Drawing.Size(51, 20);
        this.txtDiorCol2Width.TabIndex = 2;
        this.txtDiorCol2Width.Text = "0.060";
        this.txtDiorCol2Width.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtDiorCol2Width.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // txtDiorCol1Width
        // 
        this.txtDiorCol1Width.Location = new System.Drawing.Point(173, 36);
        this.txtDiorCol1Width.Name = "txtDiorCol1Width";
        this.txtDiorCol1Width.Size = new System.Drawing.Size(51, 20);
        this.txtDiorCol1Width.TabIndex = 1;
        this.txtDiorCol1Width.Text = "0.035";
        this.txtDiorCol1Width.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtDiorCol1Width.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblPolyDirection
        // 
        this.lblPolyDirection.AutoSize = true;
        this.lblPolyDirection.Location = new System.Drawing.Point(11, 308);
        this.lblPolyDirection.Name = "lblPolyDirection";
        this.lblPolyDirection.Size = new System.Drawing.Size(146, 13);
        this.lblPolyDirection.TabIndex = 19;
        this.lblPolyDirection.Text = "Φορά αρίθμησης κορυφών :";
        // 
        // lblNameDGM
        // 
        this.lblNameDGM.AutoSize = true;
        this.lblNameDGM.Location = new System.Drawing.Point(6, 146);
        this.lblNameDGM.Name = "lblNameDGM";
        this.lblNameDGM.Size = new System.Drawing.Size(104, 13);
        this.lblNameDGM.TabIndex = 22;
        this.lblNameDGM.Text = "DGM_PROP_FINAL";
        // 
        // cmbNameDgmPropFinal
        // 
        this.cmbNameDgmPropFinal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbNameDgmPropFinal.Enabled = false;
        this.cmbNameDgmPropFinal.FormattingEnabled = true;
        this.cmbNameDgmPropFinal.Items.AddRange(new object[] { "Alpha", "alpha", "Number" });
        this.cmbNameDgmPropFinal.Location = new System.Drawing.Point(123, 143);
        this.cmbNameDgmPropFinal.Name = "cmbNameDgmPropFinal";
        this.cmbNameDgmPropFinal.Size = new System.Drawing.Size(90, 21);
        this.cmbNameDgmPropFinal.TabIndex = 21;
        this.cmbNameDgmPropFinal.Tag = "DGM_PROP_FINAL";
        this.cmbNameDgmPropFinal.SelectedIndexChanged += new System.EventHandler(this.CheckOk);
        // 
        // groupBox1
        // 
        this.groupBox1.Controls.Add(this.radioBtnDasika);
        this.groupBox1.Controls.Add(this.chkIsAtKtima);
        this.groupBox1.Controls.Add(this.radioBtnTopografiko);
        this.groupBox1.Controls.Add(this.radioBtnPraksi);
        this.groupBox1.Controls.Add(this.radioBtnGeometrikiMetavoli);
        this.groupBox1.Location = new System.Drawing.Point(10, 14);
        this.groupBox1.Name = "groupBox1";
        this.groupBox1.Size = new System.Drawing.Size(366, 144);
        this.groupBox1.TabIndex = 24;
        this.groupBox1.TabStop = false;
        this.groupBox1.Text = "Είδος Διαγράμματος";
        // 
        // radioBtnDasika
        // 
        this.radioBtnDasika.AutoSize = true;
        this.radioBtnDasika.Location = new System.Drawing.Point(6, 114);
        this.radioBtnDasika.Name = "radioBtnDasika";
        this.radioBtnDasika.Size = new System.Drawing.Size(281, 17);
        this.radioBtnDasika.TabIndex = 19;
        this.radioBtnDasika.Text = "ΔΓΜ Γεωμετρικών Μεταβολών Δασικών Υπηρεσιών";
        this.radioBtnDasika.UseVisualStyleBackColor = true;
        // 
        // chkIsAtKtima
        // 
        this.chkIsAtKtima.AutoSize = true;
        this.chkIsAtKtima.Enabled = false;
        this.chkIsAtKtima.Location = new System.Drawing.Point(60, 42);
        this.chkIsAtKtima.Name = "chkIsAtKtima";
        this.chkIsAtKtima.Size = new System.Drawing.Size(303, 17);
        this.chkIsAtKtima.TabIndex = 18;
        this.chkIsAtKtima.Text = "Βρίσκεστε εντός περιοχής λειτουργίας Κτηματολογίου;";
        this.chkIsAtKtima.UseVisualStyleBackColor = true;
        this.chkIsAtKtima.CheckedChanged += new System.EventHandler(this.radioBtnTopografiko_CheckedChanged);
        // 
        // groupBox2
        // 
        this.groupBox2.Controls.Add(this.chkCreateAreaA);
        this.groupBox2.Controls.Add(this.chkCreateAreaD);
        this.groupBox2.Controls.Add(this.chkDistDasikaCAD);
        this.groupBox2.Controls.Add(this.chkDistDasika);
        this.groupBox2.Controls.Add(this.chkCreateDasika);
        this.groupBox2.Controls.Add(this.txtNameProthemaDasika);
        this.groupBox2.Controls.Add(this.cmbNameDasika);
        this.groupBox2.Controls.Add(this.lblNameDasika);
        this.groupBox2.Controls.Add(this.selectDgmPolysButton);
        this.groupBox2.Controls.Add(this.selectPstPolysButton);
        this.groupBox2.Controls.Add(this.chkDistLineXmVstCAD);
        this.groupBox2.Controls.Add(this.chkDistEasFinalCAD);
        this.groupBox2.Controls.Add(this.chkDistEasCAD);
        this.groupBox2.Controls.Add(this.chkDistVstFinalCAD);
        this.groupBox2.Controls.Add(this.chkDistVstCAD);
        this.groupBox2.Controls.Add(this.chkDistTopoNewCAD);
        this.groupBox2.Controls.Add(this.chkDistPSTCAD);
        this.groupBox2.Controls.Add(this.chkDistAREASCAD);
        this.groupBox2.Controls.Add(this.chkDistBLDCAD);
        this.groupBox2.Controls.Add(this.chkDistTopoCAD);
        this.groupBox2.Controls.Add(this.chkDistDGMCAD);
        this.groupBox2.Controls.Add(this.label2);
        this.groupBox2.Controls.Add(this.chkDistEasFinal);
        this.groupBox2.Controls.Add(this.chkDistEas);
        this.groupBox2.Controls.Add(this.chkDistVstFinal);
        this.groupBox2.Controls.Add(this.chkDistVst);
        this.groupBox2.Controls.Add(this.chkDistTopoNew);
        this.groupBox2.Controls.Add(this.chkDistPST);
        this.groupBox2.Controls.Add(this.chkDistAREAS);
        this.groupBox2.Controls.Add(this.chkDistBLD);
        this.groupBox2.Controls.Add(this.chkDistTopo);
        this.groupBox2.Controls.Add(this.chkDistDGM);
        this.groupBox2.Controls.Add(this.label1);
        this.groupBox2.Controls.Add(this.lblLayerNameType);
        this.groupBox2.Controls.Add(this.lblLayerName);
        this.groupBox2.Controls.Add(this.chkCreateLineXmVst);
        this.groupBox2.Controls.Add(this.chkCreateEasFinal);
        this.groupBox2.Controls.Add(this.chkCreateEas);
        this.groupBox2.Controls.Add(this.chkCreateVstFinal);
        this.groupBox2.Controls.Add(this.chkCreateVst);
        this.groupBox2.Controls.Add(this.chkCreateBld);
        this.groupBox2.Controls.Add(this.chkCreateDgm);
        this.groupBox2.Controls.Add(this.chkCreatePst);
        this.groupBox2.Controls.Add(this.chkCreatePropNew);
        this.groupBox2.Controls.Add(this.chkCreateProp);
        this.groupBox2.Controls.Add(this.lblToBeCreated);
        this.groupBox2.Controls.Add(this.txtNameProthemaLineXmVst);
        this.groupBox2.Controls.Add(this.txtNameProthemaEasFinal);
        this.groupBox2.Controls.Add(this.txtNameProthemaEas);
        this.groupBox2.Controls.Add(this.txtNameProthemaVstFinal);
        this.groupBox2.Controls.Add(this.txtNameProthemaVst);
        this.groupBox2.Controls.Add(this.txtNameProthemaBld);
        this.groupBox2.Controls.Add(this.txtNameProthemaAreas);
        this.groupBox2.Controls.Add(this.txtNameProthemaDgm);
        this.groupBox2.Controls.Add(this.txtNameProthemaPst);
        this.groupBox2.Controls.Add(this.txtNameProthemaTopoPropNew);
        this.groupBox2.Controls.Add(this.cmbNameLineXmVst);
        this.groupBox2.Controls.Add(this.lblNameLineXmVst);
        this.groupBox2.Controls.Add(this.cmbNameEasFinal);
        this.groupBox2.Controls.Add(this.lblNameEasFinal);
        this.groupBox2.Controls.Add(this.cmbNameEas);
        this.groupBox2.Controls.Add(this.lblNameEas);
        this.groupBox2.Controls.Add(this.cmbNameVstFinal);
        this.groupBox2.Controls.Add(this.lblNameVstFinal);
        this.groupBox2.Controls.Add(this.cmbNameVst);
        this.groupBox2.Controls.Add(this.lblNameVst);
        this.groupBox2.Controls.Add(this.cmbNamePropNew);
        this.groupBox2.Controls.Add(this.lblNamePropNew);
        this.groupBox2.Controls.Add(this.txtNameProthemaTopoProp);
        this.groupBox2.Controls.Add(this.lblNameProthema);
        this.groupBox2.Controls.Add(this.cmbNameBld);
        this.groupBox2.Controls.Add(this.lblNameBld);
        this.groupBox2.Controls.Add(this.cmbNameAreas);
        this.groupBox2.Controls.Add(this.lblNameAreas);
        this.groupBox2.Controls.Add(this.cmbNameDgmPropFinal);
        this.groupBox2.Controls.Add(this.cmbNameProp);
        this.groupBox2.Controls.Add(this.lblNameDGM);
        this.groupBox2.Controls.Add(this.lblNameProp);
        this.groupBox2.Controls.Add(this.cmbNamePST);
        this.groupBox2.Controls.Add(this.lblNamePst);
        this.groupBox2.Location = new System.Drawing.Point(6, 6);
        this.groupBox2.Name = "groupBox2";
        this.groupBox2.Size = new System.Drawing.Size(692, 520);
        this.groupBox2.TabIndex = 25;
        this.groupBox2.TabStop = false;
        this.groupBox2.Text = "Τύποι αρίθμισης";
        // 
        // chkCreateAreaA
        // 
        this.chkCreateAreaA.AutoSize = true;
        this.chkCreateAreaA.Enabled = false;
        this.chkCreateAreaA.Location = new System.Drawing.Point(585, 396);
        this.chkCreateAreaA.Name = "chkCreateAreaA";
        this.chkCreateAreaA.Size = new System.Drawing.Size(68, 17);
        this.chkCreateAreaA.TabIndex = 96;
        this.chkCreateAreaA.Tag = "AREAS";
        this.chkCreateAreaA.Text = "AREA_A";
        this.chkCreateAreaA.UseVisualStyleBackColor = true;
        // 
        // chkCreateAreaD
        // 
        this.chkCreateAreaD.AutoSize = true;
        this.chkCreateAreaD.Enabled = false;
        this.chkCreateAreaD.Location = new System.Drawing.Point(585, 367);
        this.chkCreateAreaD.Name = "chkCreateAreaD";
        this.chkCreateAreaD.Size = new System.Drawing.Size(69, 17);
        this.chkCreateAreaD.TabIndex = 95;
        this.chkCreateAreaD.Tag = "AREAS";
        this.chkCreateAreaD.Text = "AREA_D";
        this.chkCreateAreaD.UseVisualStyleBackColor = true;
        // 
        // chkDistDasikaCAD
        // 
        this.chkDistDasikaCAD.AutoSize = true;
        this.chkDistDasikaCAD.Enabled = false;
        this.chkDistDasikaCAD.Location = new System.Drawing.Point(385, 340);
        this.chkDistDasikaCAD.Name = "chkDistDasikaCAD";
        this.chkDistDasikaCAD.Size = new System.Drawing.Size(15, 14);
        this.chkDistDasikaCAD.TabIndex = 94;
        this.chkDistDasikaCAD.Tag = "DASIKA";
        this.chkDistDasikaCAD.UseVisualStyleBackColor = true;
        // 
        // chkDistDasika
        // 
        this.chkDistDasika.AutoSize = true;
        this.chkDistDasika.Enabled = false;
        this.chkDistDasika.Location = new System.Drawing.Point(479, 340);
        this.chkDistDasika.Name = "chkDistDasika";
        this.chkDistDasika.Size = new System.Drawing.Size(15, 14);
        this.chkDistDasika.TabIndex = 93;
        this.chkDistDasika.Tag = "DASIKA";
        this.chkDistDasika.UseVisualStyleBackColor = true;
        // 
        // chkCreateDasika
        // 
        this.chkCreateDasika.AutoSize = true;
        this.chkCreateDasika.Enabled = false;
        this.chkCreateDasika.Location = new System.Drawing.Point(585, 340);
        this.chkCreateDasika.Name = "chkCreateDasika";
        this.chkCreateDasika.Size = new System.Drawing.Size(15, 14);
        this.chkCreateDasika.TabIndex = 92;
        this.chkCreateDasika.Tag = "DASIKA";
        this.chkCreateDasika.UseVisualStyleBackColor = true;
        this.chkCreateDasika.CheckedChanged += new System.EventHandler(this.ChkCreateProp_CheckedChanged);
        // 
        // txtNameProthemaDasika
        // 
        this.txtNameProthemaDasika.Enabled = false;
        this.txtNameProthemaDasika.Location = new System.Drawing.Point(269, 337);
        this.txtNameProthemaDasika.Name = "txtNameProthemaDasika";
        this.txtNameProthemaDasika.Size = new System.Drawing.Size(46, 20);
        this.txtNameProthemaDasika.TabIndex = 91;
        this.txtNameProthemaDasika.Tag = "DASIKA";
        this.txtNameProthemaDasika.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // 
        // cmbNameDasika
        // 
        this.cmbNameDasika.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbNameDasika.Enabled = false;
        this.cmbNameDasika.FormattingEnabled = true;
        this.cmbNameDasika.Items.AddRange(new object[] { "Alpha", "alpha", "Number" });
        this.cmbNameDasika.Location = new System.Drawing.Point(123, 336);
        this.cmbNameDasika.Name = "cmbNameDasika";
        this.cmbNameDasika.Size = new System.Drawing.Size(90, 21);
        this.cmbNameDasika.TabIndex = 89;
        this.cmbNameDasika.Tag = "DASIKA";
        this.cmbNameDasika.SelectedIndexChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblNameDasika
        // 
        this.lblNameDasika.AutoSize = true;
        this.lblNameDasika.Location = new System.Drawing.Point(6, 339);
        this.lblNameDasika.Name = "lblNameDasika";
        this.lblNameDasika.Size = new System.Drawing.Size(43, 13);
        this.lblNameDasika.TabIndex = 90;
        this.lblNameDasika.Text = "ΔΑΣΙΚΑ";
        // 
        // selectDgmPolysButton
        // 
        this.selectDgmPolysButton.Location = new System.Drawing.Point(618, 144);
        this.selectDgmPolysButton.Name = "selectDgmPolysButton";
        this.selectDgmPolysButton.Size = new System.Drawing.Size(68, 20);
        this.selectDgmPolysButton.TabIndex = 88;
        this.selectDgmPolysButton.Tag = "DGM_PROP_FINAL";
        this.selectDgmPolysButton.Text = "...";
        this.selectDgmPolysButton.UseVisualStyleBackColor = true;
        this.selectDgmPolysButton.Click += new System.EventHandler(this.selectDgmPolysButton_Click);
        // 
        // selectPstPolysButton
        // 
        this.selectPstPolysButton.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, ((byte)(161)));
        this.selectPstPolysButton.Location = new System.Drawing.Point(618, 116);
        this.selectPstPolysButton.Name = "selectPstPolysButton";
        this.selectPstPolysButton.Size = new System.Drawing.Size(68, 21);
        this.selectPstPolysButton.TabIndex = 87;
        this.selectPstPolysButton.Tag = "PST_KAEK";
        this.selectPstPolysButton.Text = "...";
        this.selectPstPolysButton.UseVisualStyleBackColor = true;
        this.selectPstPolysButton.Click += new System.EventHandler(this.selectPstPolysButton_Click);
        // 
        // chkDistLineXmVstCAD
        // 
        this.chkDistLineXmVstCAD.AutoSize = true;
        this.chkDistLineXmVstCAD.Enabled = false;
        this.chkDistLineXmVstCAD.Location = new System.Drawing.Point(385, 308);
        this.chkDistLineXmVstCAD.Name = "chkDistLineXmVstCAD";
        this.chkDistLineXmVstCAD.Size = new System.Drawing.Size(15, 14);
        this.chkDistLineXmVstCAD.TabIndex = 86;
        this.chkDistLineXmVstCAD.Tag = "LINE_XM_VST";
        this.chkDistLineXmVstCAD.UseVisualStyleBackColor = true;
        // 
        // chkDistEasFinalCAD
        // 
        this.chkDistEasFinalCAD.AutoSize = true;
        this.chkDistEasFinalCAD.Enabled = false;
        this.chkDistEasFinalCAD.Location = new System.Drawing.Point(385, 282);
        this.chkDistEasFinalCAD.Name = "chkDistEasFinalCAD";
        this.chkDistEasFinalCAD.Size = new System.Drawing.Size(15, 14);
        this.chkDistEasFinalCAD.TabIndex = 85;
        this.chkDistEasFinalCAD.Tag = "EAS_FINAL";
        this.chkDistEasFinalCAD.UseVisualStyleBackColor = true;
        // 
        // chkDistEasCAD
        // 
        this.chkDistEasCAD.AutoSize = true;
        this.chkDistEasCAD.Enabled = false;
        this.chkDistEasCAD.Location = new System.Drawing.Point(385, 255);
        this.chkDistEasCAD.Name = "chkDistEasCAD";
        this.chkDistEasCAD.Size = new System.Drawing.Size(15, 14);
        this.chkDistEasCAD.TabIndex = 84;
        this.chkDistEasCAD.Tag = "EAS";
        this.chkDistEasCAD.UseVisualStyleBackColor = true;
        // 
        // chkDistVstFinalCAD
        // 
        this.chkDistVstFinalCAD.AutoSize = true;
        this.chkDistVstFinalCAD.Enabled = false;
        this.chkDistVstFinalCAD.Location = new System.Drawing.Point(385, 227);
        this.chkDistVstFinalCAD.Name = "chkDistVstFinalCAD";
        this.chkDistVstFinalCAD.Size = new System.Drawing.Size(15, 14);
        this.chkDistVstFinalCAD.TabIndex = 83;
        this.chkDistVstFinalCAD.Tag = "VST_FINAL";
        this.chkDistVstFinalCAD.UseVisualStyleBackColor = true;
        // 
        // chkDistVstCAD
        // 
        this.chkDistVstCAD.AutoSize = true;
        this.chkDistVstCAD.Enabled = false;
        this.chkDistVstCAD.Location = new System.Drawing.Point(385, 199);
        this.chkDistVstCAD.Name = "chkDistVstCAD";
        this.chkDistVstCAD.Size = new System.Drawing.Size(15, 14);
        this.chkDistVstCAD.TabIndex = 82;
        this.chkDistVstCAD.Tag = "VST";
        this.chkDistVstCAD.UseVisualStyleBackColor = true;
        // 
        // chkDistTopoNewCAD
        // 
        this.chkDistTopoNewCAD.AutoSize = true;
        this.chkDistTopoNewCAD.Enabled = false;
        this.chkDistTopoNewCAD.Location = new System.Drawing.Point(385, 93);
        this.chkDistTopoNewCAD.Name = "chkDistTopoNewCAD";
        this.chkDistTopoNewCAD.Size = new System.Drawing.Size(15, 14);
        this.chkDistTopoNewCAD.TabIndex = 81;
        this.chkDistTopoNewCAD.Tag = "TOPO_PROP_NEW";
        this.chkDistTopoNewCAD.UseVisualStyleBackColor = true;
        // 
        // chkDistPSTCAD
        // 
        this.chkDistPSTCAD.AutoSize = true;
        this.chkDistPSTCAD.Enabled = false;
        this.chkDistPSTCAD.Location = new System.Drawing.Point(385, 120);
        this.chkDistPSTCAD.Name = "chkDistPSTCAD";
        this.chkDistPSTCAD.Size = new System.Drawing.Size(15, 14);
        this.chkDistPSTCAD.TabIndex = 80;
        this.chkDistPSTCAD.Tag = "PST_KAEK";
        this.chkDistPSTCAD.UseVisualStyleBackColor = true;
        // 
        // chkDistAREASCAD
        // 
        this.chkDistAREASCAD.AutoSize = true;
        this.chkDistAREASCAD.Enabled = false;
        this.chkDistAREASCAD.Location = new System.Drawing.Point(385, 367);
        this.chkDistAREASCAD.Name = "chkDistAREASCAD";
        this.chkDistAREASCAD.Size = new System.Drawing.Size(84, 17);
        this.chkDistAREASCAD.TabIndex = 79;
        this.chkDistAREASCAD.Tag = "AREAS";
        this.chkDistAREASCAD.Text = "(AREA A/D)";
        this.chkDistAREASCAD.UseVisualStyleBackColor = true;
        // 
        // chkDistBLDCAD
        // 
        this.chkDistBLDCAD.AutoSize = true;
        this.chkDistBLDCAD.Enabled = false;
        this.chkDistBLDCAD.Location = new System.Drawing.Point(385, 174);
        this.chkDistBLDCAD.Name = "chkDistBLDCAD";
        this.chkDistBLDCAD.Size = new System.Drawing.Size(15, 14);
        this.chkDistBLDCAD.TabIndex = 78;
        this.chkDistBLDCAD.Tag = "BLD";
        this.chkDistBLDCAD.UseVisualStyleBackColor = true;
        // 
        // chkDistTopoCAD
        // 
        this.chkDistTopoCAD.AutoSize = true;
        this.chkDistTopoCAD.Enabled = false;
        this.chkDistTopoCAD.Location = new System.Drawing.Point(385, 64);
        this.chkDistTopoCAD.Name = "chkDistTopoCAD";
        this.chkDistTopoCAD.Size = new System.Drawing.Size(15, 14);
        this.chkDistTopoCAD.TabIndex = 76;
        this.chkDistTopoCAD.Tag = "TOPO_PROP";
        this.chkDistTopoCAD.UseVisualStyleBackColor = true;
        // 
        // chkDistDGMCAD
        // 
        this.chkDistDGMCAD.AutoSize = true;
        this.chkDistDGMCAD.Enabled = false;
        this.chkDistDGMCAD.Location = new System.Drawing.Point(385, 147);
        this.chkDistDGMCAD.Name = "chkDistDGMCAD";
        this.chkDistDGMCAD.Size = new System.Drawing.Size(15, 14);
        this.chkDistDGMCAD.TabIndex = 77;
        this.chkDistDGMCAD.Tag = "DGM_PROP_FINAL";
        this.chkDistDGMCAD.UseVisualStyleBackColor = true;
        // 
        // label2
        // 
        this.label2.AutoSize = true;
        this.label2.Location = new System.Drawing.Point(358, 16);
        this.label2.Name = "label2";
        this.label2.Size = new System.Drawing.Size(68, 26);
        this.label2.TabIndex = 75;
        this.label2.Text = "Αποστάσεις\r\nστο σχέδιο";
        this.label2.TextAlign = System.Drawing.ContentAlignment.TopCenter;
        // 
        // chkDistEasFinal
        // 
        this.chkDistEasFinal.AutoSize = true;
        this.chkDistEasFinal.Enabled = false;
        this.chkDistEasFinal.Location = new System.Drawing.Point(479, 282);
        this.chkDistEasFinal.Name = "chkDistEasFinal";
        this.chkDistEasFinal.Size = new System.Drawing.Size(15, 14);
        this.chkDistEasFinal.TabIndex = 74;
        this.chkDistEasFinal.Tag = "EAS_FINAL";
        this.chkDistEasFinal.UseVisualStyleBackColor = true;
        // 
        // chkDistEas
        // 
        this.chkDistEas.AutoSize = true;
        this.chkDistEas.Enabled = false;
        this.chkDistEas.Location = new System.Drawing.Point(479, 255);
        this.chkDistEas.Name = "chkDistEas";
        this.chkDistEas.Size = new System.Drawing.Size(15, 14);
        this.chkDistEas.TabIndex = 73;
        this.chkDistEas.Tag = "EAS";
        this.chkDistEas.UseVisualStyleBackColor = true;
        // 
        // chkDistVstFinal
        // 
        this.chkDistVstFinal.AutoSize = true;
        this.chkDistVstFinal.Enabled = false;
        this.chkDistVstFinal.Location = new System.Drawing.Point(479, 227);
        this.chkDistVstFinal.Name = "chkDistVstFinal";
        this.chkDistVstFinal.Size = new System.Drawing.Size(15, 14);
        this.chkDistVstFinal.TabIndex = 72;
        this.chkDistVstFinal.Tag = "VST_FINAL";
        this.chkDistVstFinal.UseVisualStyleBackColor = true;
        // 
        // chkDistVst
        // 
        this.chkDistVst.AutoSize = true;
        this.chkDistVst.Enabled = false;
        this.chkDistVst.Location = new System.Drawing.Point(479, 199);
        this.chkDistVst.Name = "chkDistVst";
        this.chkDistVst.Size = new System.Drawing.Size(15, 14);
        this.chkDistVst.TabIndex = 71;
        this.chkDistVst.Tag = "VST";
        this.chkDistVst.UseVisualStyleBackColor = true;
        // 
        // chkDistTopoNew
        // 
        this.chkDistTopoNew.AutoSize = true;
        this.chkDistTopoNew.Enabled = false;
        this.chkDistTopoNew.Location = new System.Drawing.Point(479, 93);
        this.chkDistTopoNew.Name = "chkDistTopoNew";
        this.chkDistTopoNew.Size = new System.Drawing.Size(15, 14);
        this.chkDistTopoNew.TabIndex = 70;
        this.chkDistTopoNew.Tag = "TOPO_PROP_NEW";
        this.chkDistTopoNew.UseVisualStyleBackColor = true;
        // 
        // chkDistPST
        // 
        this.chkDistPST.AutoSize = true;
        this.chkDistPST.Enabled = false;
        this.chkDistPST.Location = new System.Drawing.Point(479, 120);
        this.chkDistPST.Name = "chkDistPST";
        this.chkDistPST.Size = new System.Drawing.Size(15, 14);
        this.chkDistPST.TabIndex = 69;
        this.chkDistPST.Tag = "PST_KAEK";
        this.chkDistPST.UseVisualStyleBackColor = true;
        // 
        // chkDistAREAS
        // 
        this.chkDistAREAS.AutoSize = true;
        this.chkDistAREAS.Enabled = false;
        this.chkDistAREAS.Location = new System.Drawing.Point(479, 367);
        this.chkDistAREAS.Name = "chkDistAREAS";
        this.chkDistAREAS.Size = new System.Drawing.Size(84, 17);
        this.chkDistAREAS.TabIndex = 68;
        this.chkDistAREAS.Tag = "AREAS";
        this.chkDistAREAS.Text = "(AREA A/D)";
        this.chkDistAREAS.UseVisualStyleBackColor = true;
        // 
        // chkDistBLD
        // 
        this.chkDistBLD.AutoSize = true;
        this.chkDistBLD.Enabled = false;
        this.chkDistBLD.Location = new System.Drawing.Point(479, 174);
        this.chkDistBLD.Name = "chkDistBLD";
        this.chkDistBLD.Size = new System.Drawing.Size(15, 14);
        this.chkDistBLD.TabIndex = 67;
        this.chkDistBLD.Tag = "BLD";
        this.chkDistBLD.UseVisualStyleBackColor = true;
        // 
        // chkDistTopo
        // 
        this.chkDistTopo.AutoSize = true;
        this.chkDistTopo.Enabled = false;
        this.chkDistTopo.Location = new System.Drawing.Point(479, 64);
        this.chkDistTopo.Name = "chkDistTopo";
        this.chkDistTopo.Size = new System.Drawing.Size(15, 14);
        this.chkDistTopo.TabIndex = 65;
        this.chkDistTopo.Tag = "TOPO_PROP";
        this.chkDistTopo.UseVisualStyleBackColor = true;
        // 
        // chkDistDGM
        // 
        this.chkDistDGM.AutoSize = true;
        this.chkDistDGM.Enabled = false;
        this.chkDistDGM.Location = new System.Drawing.Point(479, 147);
        this.chkDistDGM.Name = "chkDistDGM";
        this.chkDistDGM.Size = new System.Drawing.Size(15, 14);
        this.chkDistDGM.TabIndex = 66;
        this.chkDistDGM.Tag = "DGM_PROP_FINAL";
        this.chkDistDGM.UseVisualStyleBackColor = true;
        // 
        // label1
        // 
        this.label1.AutoSize = true;
        this.label1.Location = new System.Drawing.Point(452, 16);
        this.label1.Name = "label1";
        this.label1.Size = new System.Drawing.Size(73, 26);
        this.label1.TabIndex = 64;
        this.label1.Text = "Στήλη \r\nαποστάσεων";
        this.label1.TextAlign = System.Drawing.ContentAlignment.TopCenter;
        // 
        // lblLayerNameType
        // 
        this.lblLayerNameType.AutoSize = true;
        this.lblLayerNameType.Location = new System.Drawing.Point(123, 29);
        this.lblLayerNameType.Name = "lblLayerNameType";
        this.lblLayerNameType.Size = new System.Drawing.Size(90, 13);
        this.lblLayerNameType.TabIndex = 63;
        this.lblLayerNameType.Text = "Τύπος αρίθμισης";
        this.lblLayerNameType.TextAlign = System.Drawing.ContentAlignment.TopCenter;
        // 
        // lblLayerName
        // 
        this.lblLayerName.AutoSize = true;
        this.lblLayerName.Location = new System.Drawing.Point(9, 29);
        this.lblLayerName.Name = "lblLayerName";
        this.lblLayerName.Size = new System.Drawing.Size(70, 13);
        this.lblLayerName.TabIndex = 62;
        this.lblLayerName.Text = "Όνομα Layer";
        this.lblLayerName.TextAlign = System.Drawing.ContentAlignment.TopCenter;
        // 
        // chkCreateLineXmVst
        // 
        this.chkCreateLineXmVst.AutoSize = true;
        this.chkCreateLineXmVst.Enabled = false;
        this.chkCreateLineXmVst.Location = new System.Drawing.Point(585, 308);
        this.chkCreateLineXmVst.Name = "chkCreateLineXmVst";
        this.chkCreateLineXmVst.Size = new System.Drawing.Size(15, 14);
        this.chkCreateLineXmVst.TabIndex = 61;
        this.chkCreateLineXmVst.Tag = "LINE_XM_VST";
        this.chkCreateLineXmVst.UseVisualStyleBackColor = true;
        this.chkCreateLineXmVst.CheckedChanged += new System.EventHandler(this.ChkCreateProp_CheckedChanged);
        // 
        // chkCreateEasFinal
        // 
        this.chkCreateEasFinal.AutoSize = true;
        this.chkCreateEasFinal.Enabled = false;
        this.chkCreateEasFinal.Location = new System.Drawing.Point(585, 282);
        this.chkCreateEasFinal.Name = "chkCreateEasFinal";
        this.chkCreateEasFinal.Size = new System.Drawing.Size(15, 14);
        this.chkCreateEasFinal.TabIndex = 60;
        this.chkCreateEasFinal.Tag = "EAS_FINAL";
        this.chkCreateEasFinal.UseVisualStyleBackColor = true;
        this.chkCreateEasFinal.CheckedChanged += new System.EventHandler(this.ChkCreateProp_CheckedChanged);
        // 
        // chkCreateEas
        // 
        this.chkCreateEas.AutoSize = true;
        this.chkCreateEas.Enabled = false;
        this.chkCreateEas.Location = new System.Drawing.Point(585, 255);
        this.chkCreateEas.Name = "chkCreateEas";
        this.chkCreateEas.Size = new System.Drawing.Size(15, 14);
        this.chkCreateEas.TabIndex = 59;
        this.chkCreateEas.Tag = "EAS";
        this.chkCreateEas.UseVisualStyleBackColor = true;
        this.chkCreateEas.CheckedChanged += new System.EventHandler(this.ChkCreateProp_CheckedChanged);
        // 
        // chkCreateVstFinal
        // 
        this.chkCreateVstFinal.AutoSize = true;
        this.chkCreateVstFinal.Enabled = false;
        this.chkCreateVstFinal.Location = new System.Drawing.Point(585, 227);
        this.chkCreateVstFinal.Name = "chkCreateVstFinal";
        this.chkCreateVstFinal.Size = new System.Drawing.Size(15, 14);
        this.chkCreateVstFinal.TabIndex = 58;
        this.chkCreateVstFinal.Tag = "VST_FINAL";
        this.chkCreateVstFinal.UseVisualStyleBackColor = true;
        this.chkCreateVstFinal.CheckedChanged += new System.EventHandler(this.ChkCreateProp_CheckedChanged);
        // 
        // chkCreateVst
        // 
        this.chkCreateVst.AutoSize = true;
        this.chkCreateVst.Enabled = false;
        this.chkCreateVst.Location = new System.Drawing.Point(585, 200);
        this.chkCreateVst.Name = "chkCreateVst";
        this.chkCreateVst.Size = new System.Drawing.Size(15, 14);
        this.chkCreateVst.TabIndex = 57;
        this.chkCreateVst.Tag = "VST";
        this.chkCreateVst.UseVisualStyleBackColor = true;
        this.chkCreateVst.CheckedChanged += new System.EventHandler(this.ChkCreateProp_CheckedChanged);
        // 
        // chkCreateBld
        // 
        this.chkCreateBld.AutoSize = true;
        this.chkCreateBld.Enabled = false;
        this.chkCreateBld.Location = new System.Drawing.Point(585, 173);
        this.chkCreateBld.Name = "chkCreateBld";
        this.chkCreateBld.Size = new System.Drawing.Size(15, 14);
        this.chkCreateBld.TabIndex = 56;
        this.chkCreateBld.Tag = "BLD";
        this.chkCreateBld.UseVisualStyleBackColor = true;
        this.chkCreateBld.CheckedChanged += new System.EventHandler(this.ChkCreateProp_CheckedChanged);
        // 
        // chkCreateDgm
        // 
        this.chkCreateDgm.AutoSize = true;
        this.chkCreateDgm.Enabled = false;
        this.chkCreateDgm.Location = new System.Drawing.Point(585, 147);
        this.chkCreateDgm.Name = "chkCreateDgm";
        this.chkCreateDgm.Size = new System.Drawing.Size(15, 14);
        this.chkCreateDgm.TabIndex = 54;
        this.chkCreateDgm.Tag = "DGM_PROP_FINAL";
        this.chkCreateDgm.UseVisualStyleBackColor = true;
        this.chkCreateDgm.CheckedChanged += new System.EventHandler(this.ChkCreateProp_CheckedChanged);
        // 
        // chkCreatePst
        // 
        this.chkCreatePst.AutoSize = true;
        this.chkCreatePst.Enabled = false;
        this.chkCreatePst.Location = new System.Drawing.Point(585, 120);
        this.chkCreatePst.Name = "chkCreatePst";
        this.chkCreatePst.Size = new System.Drawing.Size(15, 14);
        this.chkCreatePst.TabIndex = 53;
        this.chkCreatePst.Tag = "PST_KAEK";
        this.chkCreatePst.UseVisualStyleBackColor = true;
        this.chkCreatePst.CheckedChanged += new System.EventHandler(this.ChkCreateProp_CheckedChanged);
        // 
        // chkCreatePropNew
        // 
        this.chkCreatePropNew.AutoSize = true;
        this.chkCreatePropNew.Enabled = false;
        this.chkCreatePropNew.Location = new System.Drawing.Point(585, 93);
        this.chkCreatePropNew.Name = "chkCreatePropNew";
        this.chkCreatePropNew.Size = new System.Drawing.Size(15, 14);
        this.chkCreatePropNew.TabIndex = 52;
        this.chkCreatePropNew.Tag = "TOPO_PROP_NEW";
        this.chkCreatePropNew.UseVisualStyleBackColor = true;
        this.chkCreatePropNew.CheckedChanged += new System.EventHandler(this.ChkCreateProp_CheckedChanged);
        // 
        // chkCreateProp
        // 
        this.chkCreateProp.AutoSize = true;
        this.chkCreateProp.Enabled = false;
        this.chkCreateProp.Location = new System.Drawing.Point(585, 64);
        this.chkCreateProp.Name = "chkCreateProp";
        this.chkCreateProp.Size = new System.Drawing.Size(15, 14);
        this.chkCreateProp.TabIndex = 51;
        this.chkCreateProp.Tag = "TOPO_PROP";
        this.chkCreateProp.UseVisualStyleBackColor = true;
        this.chkCreateProp.CheckedChanged += new System.EventHandler(this.ChkCreateProp_CheckedChanged);
        // 
        // lblToBeCreated
        // 
        this.lblToBeCreated.AutoSize = true;
        this.lblToBeCreated.Location = new System.Drawing.Point(546, 16);
        this.lblToBeCreated.Name = "lblToBeCreated";
        this.lblToBeCreated.Size = new System.Drawing.Size(90, 26);
        this.lblToBeCreated.TabIndex = 50;
        this.lblToBeCreated.Text = "Να δημιουργηθεί\r\n πίνακας;";
        this.lblToBeCreated.TextAlign = System.Drawing.ContentAlignment.TopCenter;
        // 
        // txtNameProthemaLineXmVst
        // 
        this.txtNameProthemaLineXmVst.Enabled = false;
        this.txtNameProthemaLineXmVst.Location = new System.Drawing.Point(269, 306);
        this.txtNameProthemaLineXmVst.Name = "txtNameProthemaLineXmVst";
        this.txtNameProthemaLineXmVst.Size = new System.Drawing.Size(46, 20);
        this.txtNameProthemaLineXmVst.TabIndex = 49;
        this.txtNameProthemaLineXmVst.Tag = "LINE_XM_VST";
        this.txtNameProthemaLineXmVst.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // 
        // txtNameProthemaEasFinal
        // 
        this.txtNameProthemaEasFinal.Enabled = false;
        this.txtNameProthemaEasFinal.Location = new System.Drawing.Point(269, 279);
        this.txtNameProthemaEasFinal.Name = "txtNameProthemaEasFinal";
        this.txtNameProthemaEasFinal.Size = new System.Drawing.Size(46, 20);
        this.txtNameProthemaEasFinal.TabIndex = 48;
        this.txtNameProthemaEasFinal.Tag = "EAS_FINAL";
        this.txtNameProthemaEasFinal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // 
        // txtNameProthemaEas
        // 
        this.txtNameProthemaEas.Enabled = false;
        this.txtNameProthemaEas.Location = new System.Drawing.Point(269, 252);
        this.txtNameProthemaEas.Name = "txtNameProthemaEas";
        this.txtNameProthemaEas.Size = new System.Drawing.Size(46, 20);
        this.txtNameProthemaEas.TabIndex = 47;
        this.txtNameProthemaEas.Tag = "EAS";
        this.txtNameProthemaEas.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // 
        // txtNameProthemaVstFinal
        // 
        this.txtNameProthemaVstFinal.Enabled = false;
        this.txtNameProthemaVstFinal.Location = new System.Drawing.Point(269, 225);
        this.txtNameProthemaVstFinal.Name = "txtNameProthemaVstFinal";
        this.txtNameProthemaVstFinal.Size = new System.Drawing.Size(46, 20);
        this.txtNameProthemaVstFinal.TabIndex = 46;
        this.txtNameProthemaVstFinal.Tag = "VST_FINAL";
        this.txtNameProthemaVstFinal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // 
        // txtNameProthemaVst
        // 
        this.txtNameProthemaVst.Enabled = false;
        this.txtNameProthemaVst.Location = new System.Drawing.Point(269, 198);
        this.txtNameProthemaVst.Name = "txtNameProthemaVst";
        this.txtNameProthemaVst.Size = new System.Drawing.Size(46, 20);
        this.txtNameProthemaVst.TabIndex = 45;
        this.txtNameProthemaVst.Tag = "VST";
        this.txtNameProthemaVst.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // 
        // txtNameProthemaBld
        // 
        this.txtNameProthemaBld.Enabled = false;
        this.txtNameProthemaBld.Location = new System.Drawing.Point(269, 171);
        this.txtNameProthemaBld.Name = "txtNameProthemaBld";
        this.txtNameProthemaBld.Size = new System.Drawing.Size(46, 20);
        this.txtNameProthemaBld.TabIndex = 44;
        this.txtNameProthemaBld.Tag = "BLD";
        this.txtNameProthemaBld.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // 
        // txtNameProthemaAreas
        // 
        this.txtNameProthemaAreas.Enabled = false;
        this.txtNameProthemaAreas.Location = new System.Drawing.Point(269, 364);
        this.txtNameProthemaAreas.Name = "txtNameProthemaAreas";
        this.txtNameProthemaAreas.Size = new System.Drawing.Size(46, 20);
        this.txtNameProthemaAreas.TabIndex = 43;
        this.txtNameProthemaAreas.Tag = "AREAS";
        this.txtNameProthemaAreas.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // 
        // txtNameProthemaDgm
        // 
        this.txtNameProthemaDgm.Enabled = false;
        this.txtNameProthemaDgm.Location = new System.Drawing.Point(269, 144);
        this.txtNameProthemaDgm.Name = "txtNameProthemaDgm";
        this.txtNameProthemaDgm.Size = new System.Drawing.Size(46, 20);
        this.txtNameProthemaDgm.TabIndex = 42;
        this.txtNameProthemaDgm.Tag = "DGM_PROP_FINAL";
        this.txtNameProthemaDgm.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // 
        // txtNameProthemaPst
        // 
        this.txtNameProthemaPst.Enabled = false;
        this.txtNameProthemaPst.Location = new System.Drawing.Point(269, 117);
        this.txtNameProthemaPst.Name = "txtNameProthemaPst";
        this.txtNameProthemaPst.Size = new System.Drawing.Size(46, 20);
        this.txtNameProthemaPst.TabIndex = 41;
        this.txtNameProthemaPst.Tag = "PST_KAEK";
        this.txtNameProthemaPst.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // 
        // txtNameProthemaTopoPropNew
        // 
        this.txtNameProthemaTopoPropNew.Enabled = false;
        this.txtNameProthemaTopoPropNew.Location = new System.Drawing.Point(269, 90);
        this.txtNameProthemaTopoPropNew.Name = "txtNameProthemaTopoPropNew";
        this.txtNameProthemaTopoPropNew.Size = new System.Drawing.Size(46, 20);
        this.txtNameProthemaTopoPropNew.TabIndex = 40;
        this.txtNameProthemaTopoPropNew.Tag = "TOPO_PROP_NEW";
        this.txtNameProthemaTopoPropNew.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // 
        // cmbNameLineXmVst
        // 
        this.cmbNameLineXmVst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbNameLineXmVst.Enabled = false;
        this.cmbNameLineXmVst.FormattingEnabled = true;
        this.cmbNameLineXmVst.Items.AddRange(new object[] { "Alpha", "alpha", "Number" });
        this.cmbNameLineXmVst.Location = new System.Drawing.Point(123, 305);
        this.cmbNameLineXmVst.Name = "cmbNameLineXmVst";
        this.cmbNameLineXmVst.Size = new System.Drawing.Size(90, 21);
        this.cmbNameLineXmVst.TabIndex = 38;
        this.cmbNameLineXmVst.Tag = "LINE_XM_VST";
        this.cmbNameLineXmVst.SelectedIndexChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblNameLineXmVst
        // 
        this.lblNameLineXmVst.AutoSize = true;
        this.lblNameLineXmVst.Location = new System.Drawing.Point(6, 308);
        this.lblNameLineXmVst.Name = "lblNameLineXmVst";
        this.lblNameLineXmVst.Size = new System.Drawing.Size(80, 13);
        this.lblNameLineXmVst.TabIndex = 39;
        this.lblNameLineXmVst.Text = "LINE_XM_VST";
        // 
        // cmbNameEasFinal
        // 
        this.cmbNameEasFinal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbNameEasFinal.Enabled = false;
        this.cmbNameEasFinal.FormattingEnabled = true;
        this.cmbNameEasFinal.Items.AddRange(new object[] { "Alpha", "alpha", "Number" });
        this.cmbNameEasFinal.Location = new System.Drawing.Point(123, 278);
        this.cmbNameEasFinal.Name = "cmbNameEasFinal";
        this.cmbNameEasFinal.Size = new System.Drawing.Size(90, 21);
        this.cmbNameEasFinal.TabIndex = 36;
        this.cmbNameEasFinal.Tag = "EAS_FINAL";
        this.cmbNameEasFinal.SelectedIndexChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblNameEasFinal
        // 
        this.lblNameEasFinal.AutoSize = true;
        this.lblNameEasFinal.Location = new System.Drawing.Point(6, 281);
        this.lblNameEasFinal.Name = "lblNameEasFinal";
        this.lblNameEasFinal.Size = new System.Drawing.Size(64, 13);
        this.lblNameEasFinal.TabIndex = 37;
        this.lblNameEasFinal.Text = "EAS_FINAL";
        // 
        // cmbNameEas
        // 
        this.cmbNameEas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbNameEas.Enabled = false;
        this.cmbNameEas.FormattingEnabled = true;
        this.cmbNameEas.Items.AddRange(new object[] { "Alpha", "alpha", "Number" });
        this.cmbNameEas.Location = new System.Drawing.Point(123, 251);
        this.cmbNameEas.Name = "cmbNameEas";
        this.cmbNameEas.Size = new System.Drawing.Size(90, 21);
        this.cmbNameEas.TabIndex = 34;
        this.cmbNameEas.Tag = "EAS";
        this.cmbNameEas.SelectedIndexChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblNameEas
        // 
        this.lblNameEas.AutoSize = true;
        this.lblNameEas.Location = new System.Drawing.Point(6, 254);
        this.lblNameEas.Name = "lblNameEas";
        this.lblNameEas.Size = new System.Drawing.Size(28, 13);
        this.lblNameEas.TabIndex = 35;
        this.lblNameEas.Text = "EAS";
        // 
        // cmbNameVstFinal
        // 
        this.cmbNameVstFinal.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbNameVstFinal.Enabled = false;
        this.cmbNameVstFinal.FormattingEnabled = true;
        this.cmbNameVstFinal.Items.AddRange(new object[] { "Alpha", "alpha", "Number" });
        this.cmbNameVstFinal.Location = new System.Drawing.Point(123, 224);
        this.cmbNameVstFinal.Name = "cmbNameVstFinal";
        this.cmbNameVstFinal.Size = new System.Drawing.Size(90, 21);
        this.cmbNameVstFinal.TabIndex = 32;
        this.cmbNameVstFinal.Tag = "VST_FINAL";
        this.cmbNameVstFinal.SelectedIndexChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblNameVstFinal
        // 
        this.lblNameVstFinal.AutoSize = true;
        this.lblNameVstFinal.Location = new System.Drawing.Point(6, 227);
        this.lblNameVstFinal.Name = "lblNameVstFinal";
        this.lblNameVstFinal.Size = new System.Drawing.Size(64, 13);
        this.lblNameVstFinal.TabIndex = 33;
        this.lblNameVstFinal.Text = "VST_FINAL";
        // 
        // cmbNameVst
        // 
        this.cmbNameVst.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbNameVst.Enabled = false;
        this.cmbNameVst.FormattingEnabled = true;
        this.cmbNameVst.Items.AddRange(new object[] { "Alpha", "alpha", "Number" });
        this.cmbNameVst.Location = new System.Drawing.Point(123, 197);
        this.cmbNameVst.Name = "cmbNameVst";
        this.cmbNameVst.Size = new System.Drawing.Size(90, 21);
        this.cmbNameVst.TabIndex = 30;
        this.cmbNameVst.Tag = "VST";
        this.cmbNameVst.SelectedIndexChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblNameVst
        // 
        this.lblNameVst.AutoSize = true;
        this.lblNameVst.Location = new System.Drawing.Point(6, 200);
        this.lblNameVst.Name = "lblNameVst";
        this.lblNameVst.Size = new System.Drawing.Size(28, 13);
        this.lblNameVst.TabIndex = 31;
        this.lblNameVst.Text = "VST";
        // 
        // cmbNamePropNew
        // 
        this.cmbNamePropNew.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbNamePropNew.Enabled = false;
        this.cmbNamePropNew.FormattingEnabled = true;
        this.cmbNamePropNew.Items.AddRange(new object[] { "Alpha", "alpha", "Number" });
        this.cmbNamePropNew.Location = new System.Drawing.Point(123, 89);
        this.cmbNamePropNew.Name = "cmbNamePropNew";
        this.cmbNamePropNew.Size = new System.Drawing.Size(90, 21);
        this.cmbNamePropNew.TabIndex = 28;
        this.cmbNamePropNew.Tag = "TOPO_PROP_NEW";
        this.cmbNamePropNew.SelectedIndexChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblNamePropNew
        // 
        this.lblNamePropNew.AutoSize = true;
        this.lblNamePropNew.Location = new System.Drawing.Point(6, 92);
        this.lblNamePropNew.Name = "lblNamePropNew";
        this.lblNamePropNew.Size = new System.Drawing.Size(105, 13);
        this.lblNamePropNew.TabIndex = 29;
        this.lblNamePropNew.Text = "TOPO_PROP_NEW";
        // 
        // txtNameProthemaTopoProp
        // 
        this.txtNameProthemaTopoProp.Enabled = false;
        this.txtNameProthemaTopoProp.Location = new System.Drawing.Point(269, 63);
        this.txtNameProthemaTopoProp.Name = "txtNameProthemaTopoProp";
        this.txtNameProthemaTopoProp.Size = new System.Drawing.Size(46, 20);
        this.txtNameProthemaTopoProp.TabIndex = 22;
        this.txtNameProthemaTopoProp.Tag = "TOPO_PROP";
        this.txtNameProthemaTopoProp.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        // 
        // lblNameProthema
        // 
        this.lblNameProthema.AutoSize = true;
        this.lblNameProthema.Location = new System.Drawing.Point(249, 16);
        this.lblNameProthema.Name = "lblNameProthema";
        this.lblNameProthema.Size = new System.Drawing.Size(87, 26);
        this.lblNameProthema.TabIndex = 27;
        this.lblNameProthema.Text = " Πρόθεμα τύπου\r\nαρίθμησης";
        this.lblNameProthema.TextAlign = System.Drawing.ContentAlignment.TopCenter;
        // 
        // cmbNameBld
        // 
        this.cmbNameBld.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbNameBld.Enabled = false;
        this.cmbNameBld.FormattingEnabled = true;
        this.cmbNameBld.Items.AddRange(new object[] { "Alpha", "alpha", "Number" });
        this.cmbNameBld.Location = new System.Drawing.Point(123, 170);
        this.cmbNameBld.Name = "cmbNameBld";
        this.cmbNameBld.Size = new System.Drawing.Size(90, 21);
        this.cmbNameBld.TabIndex = 25;
        this.cmbNameBld.Tag = "BLD";
        this.cmbNameBld.SelectedIndexChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblNameBld
        // 
        this.lblNameBld.AutoSize = true;
        this.lblNameBld.Location = new System.Drawing.Point(6, 173);
        this.lblNameBld.Name = "lblNameBld";
        this.lblNameBld.Size = new System.Drawing.Size(28, 13);
        this.lblNameBld.TabIndex = 26;
        this.lblNameBld.Text = "BLD";
        // 
        // cmbNameAreas
        // 
        this.cmbNameAreas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbNameAreas.Enabled = false;
        this.cmbNameAreas.FormattingEnabled = true;
        this.cmbNameAreas.Items.AddRange(new object[] { "Alpha", "alpha", "Number" });
        this.cmbNameAreas.Location = new System.Drawing.Point(123, 363);
        this.cmbNameAreas.Name = "cmbNameAreas";
        this.cmbNameAreas.Size = new System.Drawing.Size(90, 21);
        this.cmbNameAreas.TabIndex = 23;
        this.cmbNameAreas.Tag = "AREAS";
        this.cmbNameAreas.SelectedIndexChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblNameAreas
        // 
        this.lblNameAreas.AutoSize = true;
        this.lblNameAreas.Location = new System.Drawing.Point(6, 366);
        this.lblNameAreas.Name = "lblNameAreas";
        this.lblNameAreas.Size = new System.Drawing.Size(62, 13);
        this.lblNameAreas.TabIndex = 24;
        this.lblNameAreas.Text = "AREA_A/D";
        // 
        // groupBox3
        // 
        this.groupBox3.Controls.Add(this.cmbDecimalNumForAreas);
        this.groupBox3.Controls.Add(this.lblDecimalNumForAreas);
        this.groupBox3.Controls.Add(this.cmbDecimalNumForDist);
        this.groupBox3.Controls.Add(this.lblDecimalNumForDist);
        this.groupBox3.Controls.Add(this.label5);
        this.groupBox3.Controls.Add(this.txtScaleInt);
        this.groupBox3.Controls.Add(this.txtDimHeight);
        this.groupBox3.Controls.Add(this.lblDimHeight);
        this.groupBox3.Controls.Add(this.chkCreateExcelFile);
        this.groupBox3.Controls.Add(this.chkWriteOrNo);
        this.groupBox3.Controls.Add(this.txtTableMaxHeight);
        this.groupBox3.Controls.Add(this.lblTableMaxHeight);
        this.groupBox3.Controls.Add(this.cmbDecimalNum);
        this.groupBox3.Controls.Add(this.lblDecimalNum);
        this.groupBox3.Controls.Add(this.chkCreateCoordFile);
        this.groupBox3.Controls.Add(this.lblScale);
        this.groupBox3.Controls.Add(this.cmbPolylineDirectionCB);
        this.groupBox3.Controls.Add(this.txtOffsetValue);
        this.groupBox3.Controls.Add(this.lblBlockRefHeight);
        this.groupBox3.Controls.Add(this.lblPolyDirection);
        this.groupBox3.Controls.Add(this.lblRowHeight);
        this.groupBox3.Controls.Add(this.txtBlockRefHeight);
        this.groupBox3.Controls.Add(this.lblOffsetValue);
        this.groupBox3.Controls.Add(this.txtRowHeight);
        this.groupBox3.Controls.Add(this.txtTableTextHeight);
        this.groupBox3.Controls.Add(this.lblTableTextHeight);
        this.groupBox3.Location = new System.Drawing.Point(6, 164);
        this.groupBox3.Name = "groupBox3";
        this.groupBox3.Size = new System.Drawing.Size(692, 410);
        this.groupBox3.TabIndex = 26;
        this.groupBox3.TabStop = false;
        this.groupBox3.Text = "Γενικές Ρυθμίσεις";
        // 
        // cmbDecimalNumForAreas
        // 
        this.cmbDecimalNumForAreas.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
        this.cmbDecimalNumForAreas.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbDecimalNumForAreas.FormattingEnabled = true;
        this.cmbDecimalNumForAreas.Items.AddRange(new object[] { "0", "0.0", "0.00", "0.000", "0.0000" });
        this.cmbDecimalNumForAreas.Location = new System.Drawing.Point(224, 220);
        this.cmbDecimalNumForAreas.Name = "cmbDecimalNumForAreas";
        this.cmbDecimalNumForAreas.Size = new System.Drawing.Size(460, 21);
        this.cmbDecimalNumForAreas.TabIndex = 35;
        this.cmbDecimalNumForAreas.Tag = "";
        // 
        // lblDecimalNumForAreas
        // 
        this.lblDecimalNumForAreas.AutoSize = true;
        this.lblDecimalNumForAreas.Location = new System.Drawing.Point(11, 223);
        this.lblDecimalNumForAreas.Name = "lblDecimalNumForAreas";
        this.lblDecimalNumForAreas.Size = new System.Drawing.Size(194, 13);
        this.lblDecimalNumForAreas.TabIndex = 36;
        this.lblDecimalNumForAreas.Text = "Πλήθος δεκαδικών ψηφίων εμβαδών :";
        // 
        // cmbDecimalNumForDist
        // 
        this.cmbDecimalNumForDist.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
        this.cmbDecimalNumForDist.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbDecimalNumForDist.FormattingEnabled = true;
        this.cmbDecimalNumForDist.Items.AddRange(new object[] { "0", "0.0", "0.00", "0.000", "0.0000" });
        this.cmbDecimalNumForDist.Location = new System.Drawing.Point(224, 186);
        this.cmbDecimalNumForDist.Name = "cmbDecimalNumForDist";
        this.cmbDecimalNumForDist.Size = new System.Drawing.Size(460, 21);
        this.cmbDecimalNumForDist.TabIndex = 34;
        this.cmbDecimalNumForDist.Tag = "";
        // 
        // lblDecimalNumForDist
        // 
        this.lblDecimalNumForDist.AutoSize = true;
        this.lblDecimalNumForDist.Location = new System.Drawing.Point(11, 189);
        this.lblDecimalNumForDist.Name = "lblDecimalNumForDist";
        this.lblDecimalNumForDist.Size = new System.Drawing.Size(215, 13);
        this.lblDecimalNumForDist.TabIndex = 33;
        this.lblDecimalNumForDist.Text = "Πλήθος δεκαδικών ψηφίων αποστάσεων :";
        // 
        // label5
        // 
        this.label5.AutoSize = true;
        this.label5.Font = new System.Drawing.Font("Microsoft Sans Serif", 10F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, ((byte)(161)));
        this.label5.Location = new System.Drawing.Point(581, 280);
        this.label5.Name = "label5";
        this.label5.Size = new System.Drawing.Size(27, 17);
        this.label5.TabIndex = 32;
        this.label5.Text = "1 :";
        // 
        // txtScaleInt
        // 
        this.txtScaleInt.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
        this.txtScaleInt.ImeMode = System.Windows.Forms.ImeMode.On;
        this.txtScaleInt.Location = new System.Drawing.Point(614, 280);
        this.txtScaleInt.Name = "txtScaleInt";
        this.txtScaleInt.ShortcutsEnabled = false;
        this.txtScaleInt.Size = new System.Drawing.Size(70, 20);
        this.txtScaleInt.TabIndex = 31;
        this.txtScaleInt.Text = "50";
        this.txtScaleInt.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtScaleInt.TextChanged += new System.EventHandler(this.CheckOk);
        this.txtScaleInt.KeyPress += new System.Windows.Forms.KeyPressEventHandler(this.txtScaleInt_KeyPress);
        // 
        // txtDimHeight
        // 
        this.txtDimHeight.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
        this.txtDimHeight.Location = new System.Drawing.Point(224, 126);
        this.txtDimHeight.Name = "txtDimHeight";
        this.txtDimHeight.Size = new System.Drawing.Size(460, 20);
        this.txtDimHeight.TabIndex = 29;
        this.txtDimHeight.Text = "0.002";
        this.txtDimHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtDimHeight.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblDimHeight
        // 
        this.lblDimHeight.AutoSize = true;
        this.lblDimHeight.Location = new System.Drawing.Point(11, 129);
        this.lblDimHeight.Name = "lblDimHeight";
        this.lblDimHeight.Size = new System.Drawing.Size(203, 13);
        this.lblDimHeight.TabIndex = 30;
        this.lblDimHeight.Text = "Ύψος χαρακτήρων των αποστάσεων : ";
        // 
        // chkCreateExcelFile
        // 
        this.chkCreateExcelFile.AutoSize = true;
        this.chkCreateExcelFile.Location = new System.Drawing.Point(14, 380);
        this.chkCreateExcelFile.Name = "chkCreateExcelFile";
        this.chkCreateExcelFile.Size = new System.Drawing.Size(304, 17);
        this.chkCreateExcelFile.TabIndex = 28;
        this.chkCreateExcelFile.Text = "Εξαγωγή των πινάκων συντεταγμένων σε αρχείο Excel";
        this.chkCreateExcelFile.UseVisualStyleBackColor = true;
        this.chkCreateExcelFile.CheckedChanged += new System.EventHandler(this.chkCreateExcelFile_CheckedChanged);
        // 
        // chkWriteOrNo
        // 
        this.chkWriteOrNo.AutoSize = true;
        this.chkWriteOrNo.Checked = true;
        this.chkWriteOrNo.CheckState = System.Windows.Forms.CheckState.Checked;
        this.chkWriteOrNo.Location = new System.Drawing.Point(14, 334);
        this.chkWriteOrNo.Name = "chkWriteOrNo";
        this.chkWriteOrNo.Size = new System.Drawing.Size(416, 17);
        this.chkWriteOrNo.TabIndex = 27;
        this.chkWriteOrNo.Text = "Μη αναγραφή ονομασίας σημείου όταν δεν μπορεί να βρεθεί κατάλληλη θεση";
        this.chkWriteOrNo.UseVisualStyleBackColor = true;
        // 
        // txtTableMaxHeight
        // 
        this.txtTableMaxHeight.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
        this.txtTableMaxHeight.Location = new System.Drawing.Point(224, 155);
        this.txtTableMaxHeight.Name = "txtTableMaxHeight";
        this.txtTableMaxHeight.Size = new System.Drawing.Size(460, 20);
        this.txtTableMaxHeight.TabIndex = 25;
        this.txtTableMaxHeight.Text = "0.200";
        this.txtTableMaxHeight.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtTableMaxHeight.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblTableMaxHeight
        // 
        this.lblTableMaxHeight.AutoSize = true;
        this.lblTableMaxHeight.Location = new System.Drawing.Point(11, 158);
        this.lblTableMaxHeight.Name = "lblTableMaxHeight";
        this.lblTableMaxHeight.Size = new System.Drawing.Size(115, 13);
        this.lblTableMaxHeight.TabIndex = 26;
        this.lblTableMaxHeight.Text = "Μέγιστο ύψος πίνακα";
        // 
        // cmbDecimalNum
        // 
        this.cmbDecimalNum.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) | System.Windows.Forms.AnchorStyles.Right)));
        this.cmbDecimalNum.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbDecimalNum.FormattingEnabled = true;
        this.cmbDecimalNum.Items.AddRange(new object[] { "0", "0.0", "0.00", "0.000", "0.0000" });
        this.cmbDecimalNum.Location = new System.Drawing.Point(224, 250);
        this.cmbDecimalNum.Name = "cmbDecimalNum";
        this.cmbDecimalNum.Size = new System.Drawing.Size(460, 21);
        this.cmbDecimalNum.TabIndex = 23;
        this.cmbDecimalNum.Tag = "";
        this.cmbDecimalNum.SelectedIndexChanged += new System.EventHandler(this.CheckOk);
        // 
        // lblDecimalNum
        // 
        this.lblDecimalNum.AutoSize = true;
        this.lblDecimalNum.Location = new System.Drawing.Point(11, 253);
        this.lblDecimalNum.Name = "lblDecimalNum";
        this.lblDecimalNum.Size = new System.Drawing.Size(211, 13);
        this.lblDecimalNum.TabIndex = 24;
        this.lblDecimalNum.Text = "Πλήθος δεκαδικών ψηφίων συντ/μένων :";
        // 
        // chkCreateCoordFile
        // 
        this.chkCreateCoordFile.AutoSize = true;
        this.chkCreateCoordFile.Location = new System.Drawing.Point(14, 357);
        this.chkCreateCoordFile.Name = "chkCreateCoordFile";
        this.chkCreateCoordFile.Size = new System.Drawing.Size(295, 17);
        this.chkCreateCoordFile.TabIndex = 22;
        this.chkCreateCoordFile.Text = "Δημιουργία συγκεντρωτικού αρχείου συντεταγμένων";
        this.chkCreateCoordFile.UseVisualStyleBackColor = true;
        // 
        // lblScale
        // 
        this.lblScale.AutoSize = true;
        this.lblScale.Location = new System.Drawing.Point(11, 283);
        this.lblScale.Name = "lblScale";
        this.lblScale.Size = new System.Drawing.Size(106, 13);
        this.lblScale.TabIndex = 21;
        this.lblScale.Text = "Κλίμακα σχεδίασης:";
        // 
        // pnlCoords
        // 
        this.pnlCoords.Controls.Add(this.pnlDists);
        this.pnlCoords.Controls.Add(this.lblCoordsCol3Width);
        this.pnlCoords.Controls.Add(this.txtCoordsCol1Width);
        this.pnlCoords.Controls.Add(this.lblCoordsCol2Width);
        this.pnlCoords.Controls.Add(this.txtCoordsCol2Width);
        this.pnlCoords.Controls.Add(this.lblCoordsCol1Width);
        this.pnlCoords.Controls.Add(this.txtCoordsCol3Width);
        this.pnlCoords.Location = new System.Drawing.Point(14, 7);
        this.pnlCoords.Name = "pnlCoords";
        this.pnlCoords.Size = new System.Drawing.Size(246, 174);
        this.pnlCoords.TabIndex = 27;
        this.pnlCoords.TabStop = false;
        this.pnlCoords.Text = "Ρυθμίσεις πίνακα συντεταγμένων";
        // 
        // pnlDists
        // 
        this.pnlDists.Controls.Add(this.label4);
        this.pnlDists.Controls.Add(this.txtDistWidth);
        this.pnlDists.Location = new System.Drawing.Point(3, 110);
        this.pnlDists.Name = "pnlDists";
        this.pnlDists.Size = new System.Drawing.Size(239, 48);
        this.pnlDists.TabIndex = 30;
        this.pnlDists.TabStop = false;
        this.pnlDists.Text = "Αποστάσεις";
        // 
        // label4
        // 
        this.label4.AutoSize = true;
        this.label4.Location = new System.Drawing.Point(9, 22);
        this.label4.Name = "label4";
        this.label4.Size = new System.Drawing.Size(83, 13);
        this.label4.TabIndex = 25;
        this.label4.Text = "Πλάτος στήλης";
        // 
        // txtDistWidth
        // 
        this.txtDistWidth.Location = new System.Drawing.Point(188, 19);
        this.txtDistWidth.Name = "txtDistWidth";
        this.txtDistWidth.Size = new System.Drawing.Size(49, 20);
        this.txtDistWidth.TabIndex = 24;
        this.txtDistWidth.Text = "0.040";
        this.txtDistWidth.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtDistWidth.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // pnlAreas
        // 
        this.pnlAreas.Controls.Add(this.lblAreasCol3Width);
        this.pnlAreas.Controls.Add(this.txtAreasCol1Width);
        this.pnlAreas.Controls.Add(this.txtAreasCol3Width);
        this.pnlAreas.Controls.Add(this.lblAreasCol1Width);
        this.pnlAreas.Controls.Add(this.lblAreasCol2Width);
        this.pnlAreas.Controls.Add(this.txtAreasCol2Width);
        this.pnlAreas.Location = new System.Drawing.Point(14, 187);
        this.pnlAreas.Name = "pnlAreas";
        this.pnlAreas.Size = new System.Drawing.Size(687, 273);
        this.pnlAreas.TabIndex = 28;
        this.pnlAreas.TabStop = false;
        this.pnlAreas.Text = "Ρυθμίσεις πίνακα εμβαδών";
        // 
        // pnlDiorthosi
        // 
        this.pnlDiorthosi.Controls.Add(this.lblDiorCol5Width);
        this.pnlDiorthosi.Controls.Add(this.lblDiorCol1Width);
        this.pnlDiorthosi.Controls.Add(this.lblDiorCol4Width);
        this.pnlDiorthosi.Controls.Add(this.txtDiorCol1Width);
        this.pnlDiorthosi.Controls.Add(this.lblDiorCol3Width);
        this.pnlDiorthosi.Controls.Add(this.txtDiorCol2Width);
        this.pnlDiorthosi.Controls.Add(this.lblDiorCol2Width);
        this.pnlDiorthosi.Controls.Add(this.txtDiorCol3Width);
        this.pnlDiorthosi.Controls.Add(this.txtDiorCol4Width);
        this.pnlDiorthosi.Controls.Add(this.txtDiorCol5Width);
        this.pnlDiorthosi.Location = new System.Drawing.Point(266, 7);
        this.pnlDiorthosi.Name = "pnlDiorthosi";
        this.pnlDiorthosi.Size = new System.Drawing.Size(435, 174);
        this.pnlDiorthosi.TabIndex = 29;
        this.pnlDiorthosi.TabStop = false;
        this.pnlDiorthosi.Text = "Ρυθμίσεις πίνακα διόρθωσης";
        // 
        // tabControl1
        // 
        this.tabControl1.Controls.Add(this.tabPageGeneralSettings);
        this.tabControl1.Controls.Add(this.tabPageNameTypes);
        this.tabControl1.Controls.Add(this.tabPageTableSettings);
        this.tabControl1.Controls.Add(this.tabPageDasika);
        this.tabControl1.Controls.Add(this.tbpExcelInfo);
        this.tabControl1.Location = new System.Drawing.Point(12, 12);
        this.tabControl1.Name = "tabControl1";
        this.tabControl1.SelectedIndex = 0;
        this.tabControl1.Size = new System.Drawing.Size(712, 608);
        this.tabControl1.TabIndex = 30;
        // 
        // tabPageGeneralSettings
        // 
        this.tabPageGeneralSettings.Controls.Add(this.groupBox1);
        this.tabPageGeneralSettings.Controls.Add(this.groupBox3);
        this.tabPageGeneralSettings.Location = new System.Drawing.Point(4, 22);
        this.tabPageGeneralSettings.Name = "tabPageGeneralSettings";
        this.tabPageGeneralSettings.Padding = new System.Windows.Forms.Padding(3);
        this.tabPageGeneralSettings.Size = new System.Drawing.Size(704, 582);
        this.tabPageGeneralSettings.TabIndex = 0;
        this.tabPageGeneralSettings.Text = "Γενικές Ρυθμίσεις";
        this.tabPageGeneralSettings.UseVisualStyleBackColor = true;
        // 
        // tabPageNameTypes
        // 
        this.tabPageNameTypes.Controls.Add(this.groupBox2);
        this.tabPageNameTypes.ForeColor = System.Drawing.SystemColors.ControlText;
        this.tabPageNameTypes.Location = new System.Drawing.Point(4, 22);
        this.tabPageNameTypes.Name = "tabPageNameTypes";
        this.tabPageNameTypes.Padding = new System.Windows.Forms.Padding(3);
        this.tabPageNameTypes.Size = new System.Drawing.Size(704, 582);
        this.tabPageNameTypes.TabIndex = 1;
        this.tabPageNameTypes.Text = "Τύποι Αρίθμησης";
        this.tabPageNameTypes.UseVisualStyleBackColor = true;
        // 
        // tabPageTableSettings
        // 
        this.tabPageTableSettings.Controls.Add(this.pnlCoords);
        this.tabPageTableSettings.Controls.Add(this.pnlDiorthosi);
        this.tabPageTableSettings.Controls.Add(this.pnlAreas);
        this.tabPageTableSettings.Location = new System.Drawing.Point(4, 22);
        this.tabPageTableSettings.Name = "tabPageTableSettings";
        this.tabPageTableSettings.Size = new System.Drawing.Size(704, 582);
        this.tabPageTableSettings.TabIndex = 2;
        this.tabPageTableSettings.Text = "Ρυθμίσεις Πινάκων";
        this.tabPageTableSettings.UseVisualStyleBackColor = true;
        // 
        // tabPageDasika
        // 
        this.tabPageDasika.Controls.Add(this.lblDasShpKyrStatus);
        this.tabPageDasika.Controls.Add(this.lblDasShpAnaStatus);
        this.tabPageDasika.Controls.Add(this.lblShpEncodingKyr);
        this.tabPageDasika.Controls.Add(this.cmbShpEncodingKyr);
        this.tabPageDasika.Controls.Add(this.lblShpEncodingAna);
        this.tabPageDasika.Controls.Add(this.cmbShpEncodingAna);
        this.tabPageDasika.Controls.Add(this.btnShapefileClear);
        this.tabPageDasika.Controls.Add(this.txtDasikaFileKyrosh);
        this.tabPageDasika.Controls.Add(this.txtDasikaFileAnarthsh);
        this.tabPageDasika.Controls.Add(this.chkCreateDeclaration);
        this.tabPageDasika.Controls.Add(this.chkCreateDasikaResults);
        this.tabPageDasika.Controls.Add(this.label3);
        this.tabPageDasika.Controls.Add(this.txtDasikaTolerance);
        this.tabPageDasika.Controls.Add(this.btnSelectKyrosh);
        this.tabPageDasika.Controls.Add(this.btnSelectAnarthsh);
        this.tabPageDasika.Location = new System.Drawing.Point(4, 22);
        this.tabPageDasika.Name = "tabPageDasika";
        this.tabPageDasika.Padding = new System.Windows.Forms.Padding(3);
        this.tabPageDasika.Size = new System.Drawing.Size(704, 582);
        this.tabPageDasika.TabIndex = 3;
        this.tabPageDasika.Text = "Δασικά";
        this.tabPageDasika.UseVisualStyleBackColor = true;
        // 
        // lblDasShpKyrStatus
        // 
        this.lblDasShpKyrStatus.AutoSize = true;
        this.lblDasShpKyrStatus.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(161)));
        this.lblDasShpKyrStatus.Location = new System.Drawing.Point(362, 174);
        this.lblDasShpKyrStatus.Name = "lblDasShpKyrStatus";
        this.lblDasShpKyrStatus.Size = new System.Drawing.Size(44, 13);
        this.lblDasShpKyrStatus.TabIndex = 24;
        this.lblDasShpKyrStatus.Text = "Έγκυρο";
        // 
        // lblDasShpAnaStatus
        // 
        this.lblDasShpAnaStatus.AutoSize = true;
        this.lblDasShpAnaStatus.Font = new System.Drawing.Font("Microsoft Sans Serif", 8.25F, System.Drawing.FontStyle.Italic, System.Drawing.GraphicsUnit.Point, ((byte)(161)));
        this.lblDasShpAnaStatus.Location = new System.Drawing.Point(362, 64);
        this.lblDasShpAnaStatus.Name = "lblDasShpAnaStatus";
        this.lblDasShpAnaStatus.Size = new System.Drawing.Size(44, 13);
        this.lblDasShpAnaStatus.TabIndex = 23;
        this.lblDasShpAnaStatus.Text = "Έγκυρο";
        // 
        // lblShpEncodingKyr
        // 
        this.lblShpEncodingKyr.AutoSize = true;
        this.lblShpEncodingKyr.Location = new System.Drawing.Point(47, 169);
        this.lblShpEncodingKyr.Name = "lblShpEncodingKyr";
        this.lblShpEncodingKyr.Size = new System.Drawing.Size(147, 13);
        this.lblShpEncodingKyr.TabIndex = 22;
        this.lblShpEncodingKyr.Text = "Shapefile Κύρωσης Encoding";
        // 
        // cmbShpEncodingKyr
        // 
        this.cmbShpEncodingKyr.AllowDrop = true;
        this.cmbShpEncodingKyr.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbShpEncodingKyr.FormattingEnabled = true;
        this.cmbShpEncodingKyr.Location = new System.Drawing.Point(212, 166);
        this.cmbShpEncodingKyr.Name = "cmbShpEncodingKyr";
        this.cmbShpEncodingKyr.Size = new System.Drawing.Size(129, 21);
        this.cmbShpEncodingKyr.TabIndex = 21;
        this.cmbShpEncodingKyr.SelectedIndexChanged += new System.EventHandler(this.cmbShpEncodingAna_SelectedIndexChanged);
        // 
        // lblShpEncodingAna
        // 
        this.lblShpEncodingAna.AutoSize = true;
        this.lblShpEncodingAna.Location = new System.Drawing.Point(47, 64);
        this.lblShpEncodingAna.Name = "lblShpEncodingAna";
        this.lblShpEncodingAna.Size = new System.Drawing.Size(159, 13);
        this.lblShpEncodingAna.TabIndex = 20;
        this.lblShpEncodingAna.Text = "Shapefile Ανάρτησης Encoding";
        // 
        // cmbShpEncodingAna
        // 
        this.cmbShpEncodingAna.AllowDrop = true;
        this.cmbShpEncodingAna.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
        this.cmbShpEncodingAna.FormattingEnabled = true;
        this.cmbShpEncodingAna.Location = new System.Drawing.Point(212, 61);
        this.cmbShpEncodingAna.Name = "cmbShpEncodingAna";
        this.cmbShpEncodingAna.Size = new System.Drawing.Size(129, 21);
        this.cmbShpEncodingAna.TabIndex = 19;
        this.cmbShpEncodingAna.SelectedIndexChanged += new System.EventHandler(this.cmbShpEncodingAna_SelectedIndexChanged);
        // 
        // btnShapefileClear
        // 
        this.btnShapefileClear.Location = new System.Drawing.Point(668, 64);
        this.btnShapefileClear.Name = "btnShapefileClear";
        this.btnShapefileClear.Size = new System.Drawing.Size(30, 46);
        this.btnShapefileClear.TabIndex = 10;
        this.btnShapefileClear.Text = "X";
        this.btnShapefileClear.UseVisualStyleBackColor = true;
        this.btnShapefileClear.Click += new System.EventHandler(this.btnShapefileClear_Click);
        // 
        // txtDasikaFileKyrosh
        // 
        this.txtDasikaFileKyrosh.Location = new System.Drawing.Point(212, 128);
        this.txtDasikaFileKyrosh.Name = "txtDasikaFileKyrosh";
        this.txtDasikaFileKyrosh.ReadOnly = true;
        this.txtDasikaFileKyrosh.Size = new System.Drawing.Size(450, 20);
        this.txtDasikaFileKyrosh.TabIndex = 9;
        this.txtDasikaFileKyrosh.TextChanged += new System.EventHandler(this.txtDasikaFileAnarthsh_TextChanged);
        // 
        // txtDasikaFileAnarthsh
        // 
        this.txtDasikaFileAnarthsh.Location = new System.Drawing.Point(212, 26);
        this.txtDasikaFileAnarthsh.Name = "txtDasikaFileAnarthsh";
        this.txtDasikaFileAnarthsh.ReadOnly = true;
        this.txtDasikaFileAnarthsh.Size = new System.Drawing.Size(450, 20);
        this.txtDasikaFileAnarthsh.TabIndex = 8;
        this.txtDasikaFileAnarthsh.TextChanged += new System.EventHandler(this.txtDasikaFileAnarthsh_TextChanged);
        // 
        // chkCreateDeclaration
        // 
        this.chkCreateDeclaration.AutoSize = true;
        this.chkCreateDeclaration.Location = new System.Drawing.Point(50, 318);
        this.chkCreateDeclaration.Name = "chkCreateDeclaration";
        this.chkCreateDeclaration.Size = new System.Drawing.Size(178, 17);
        this.chkCreateDeclaration.TabIndex = 7;
        this.chkCreateDeclaration.Text = "Δημιουργία Κειμένου Δήλωσης";
        this.chkCreateDeclaration.UseVisualStyleBackColor = true;
        // 
        // chkCreateDasikaResults
        // 
        this.chkCreateDasikaResults.AutoSize = true;
        this.chkCreateDasikaResults.Location = new System.Drawing.Point(50, 284);
        this.chkCreateDasikaResults.Name = "chkCreateDasikaResults";
        this.chkCreateDasikaResults.Size = new System.Drawing.Size(305, 17);
        this.chkCreateDasikaResults.TabIndex = 6;
        this.chkCreateDasikaResults.Text = "Δημιουργία Συγκεντρωτικού Πίνακα Δασικών Τμημάτων";
        this.chkCreateDasikaResults.UseVisualStyleBackColor = true;
        // 
        // label3
        // 
        this.label3.AutoSize = true;
        this.label3.Location = new System.Drawing.Point(47, 244);
        this.label3.Name = "label3";
        this.label3.Size = new System.Drawing.Size(181, 13);
        this.label3.TabIndex = 5;
        this.label3.Text = "Διαγραφή πολυγώνων με Πλάτος <";
        // 
        // txtDasikaTolerance
        // 
        this.txtDasikaTolerance.Location = new System.Drawing.Point(229, 241);
        this.txtDasikaTolerance.Name = "txtDasikaTolerance";
        this.txtDasikaTolerance.Size = new System.Drawing.Size(37, 20);
        this.txtDasikaTolerance.TabIndex = 4;
        this.txtDasikaTolerance.Text = "0.01";
        this.txtDasikaTolerance.TextAlign = System.Windows.Forms.HorizontalAlignment.Right;
        this.txtDasikaTolerance.TextChanged += new System.EventHandler(this.CheckOk);
        // 
        // btnSelectKyrosh
        // 
        this.btnSelectKyrosh.Location = new System.Drawing.Point(16, 128);
        this.btnSelectKyrosh.Name = "btnSelectKyrosh";
        this.btnSelectKyrosh.Size = new System.Drawing.Size(190, 23);
        this.btnSelectKyrosh.TabIndex = 3;
        this.btnSelectKyrosh.Text = "Επιλογή Shapefile Κύρωσης";
        this.btnSelectKyrosh.UseVisualStyleBackColor = true;
        this.btnSelectKyrosh.Click += new System.EventHandler(this.btnSelectKyrosh_Click);
        // 
        // btnSelectAnarthsh
        // 
        this.btnSelectAnarthsh.Location = new System.Drawing.Point(16, 23);
        this.btnSelectAnarthsh.Name = "btnSelectAnarthsh";
        this.btnSelectAnarthsh.Size = new System.Drawing.Size(190, 23);
        this.btnSelectAnarthsh.TabIndex = 2;
        this.btnSelectAnarthsh.Text = "Επιλογή Shapefile ανάρτησης";
        this.btnSelectAnarthsh.UseVisualStyleBackColor = true;
        this.btnSelectAnarthsh.Click += new System.EventHandler(this.btnSelectKyrosh_Click);
        // 
        // tbpExcelInfo
        // 
        this.tbpExcelInfo.Controls.Add(this.lblNumberOfDecimals);
        this.tbpExcelInfo.Controls.Add(this.nudNumberOfDecimals);
        this.tbpExcelInfo.Controls.Add(this.lblExcelSaveFileName);
        this.tbpExcelInfo.Controls.Add(this.txbExcelSaveFileName);
        this.tbpExcelInfo.Controls.Add(this.btnSelectExcelSaveFileName);
        this.tbpExcelInfo.Location = new System.Drawing.Point(4, 22);
        this.tbpExcelInfo.Name = "tbpExcelInfo";
        this.tbpExcelInfo.Padding = new System.Windows.Forms.Padding(3);
        this.tbpExcelInfo.Size = new System.Drawing.Size(704, 582);
        this.tbpExcelInfo.TabIndex = 4;
        this.tbpExcelInfo.Text = "Export to Excel";
        this.tbpExcelInfo.UseVisualStyleBackColor = true;
        // 
        // lblNumberOfDecimals
        // 
        this.lblNumberOfDecimals.AutoSize = true;
        this.lblNumberOfDecimals.Location = new System.Drawing.Point(6, 161);
        this.lblNumberOfDecimals.Name = "lblNumberOfDecimals";
        this.lblNumberOfDecimals.Size = new System.Drawing.Size(289, 13);
        this.lblNumberOfDecimals.TabIndex = 6;
        this.lblNumberOfDecimals.Text = "Πλήθος δεκαδικών ψηφίων στις στήλες συντεταγμένων";
        // 
        // nudNumberOfDecimals
        // 
        this.nudNumberOfDecimals.Location = new System.Drawing.Point(301, 159);
        this.nudNumberOfDecimals.Maximum = new decimal(new int[] { 4, 0, 0, 0 });
        this.nudNumberOfDecimals.Minimum = new decimal(new int[] { 1, 0, 0, 0 });
        this.nudNumberOfDecimals.Name = "nudNumberOfDecimals";
        this.nudNumberOfDecimals.Size = new System.Drawing.Size(59, 20);
        this.nudNumberOfDecimals.TabIndex = 5;
        this.nudNumberOfDecimals.TextAlign = System.Windows.Forms.HorizontalAlignment.Center;
        this.nudNumberOfDecimals.Value = new decimal(new int[] { 1, 0, 0, 0 });
        // 
        // lblExcelSaveFileName
        // 
        this.lblExcelSaveFileName.AutoSize = true;
        this.lblExcelSaveFileName.Location = new System.Drawing.Point(6, 90);
        this.lblExcelSaveFileName.Name = "lblExcelSaveFileName";
        this.lblExcelSaveFileName.Size = new System.Drawing.Size(103, 13);
        this.lblExcelSaveFileName.TabIndex = 4;
        this.lblExcelSaveFileName.Text = "Επιλεγμένο αρχείο:";
        // 
        // txbExcelSaveFileName
        // 
        this.txbExcelSaveFileName.Location = new System.Drawing.Point(9, 117);
        this.txbExcelSaveFileName.Name = "txbExcelSaveFileName";
        this.txbExcelSaveFileName.ReadOnly = true;
        this.txbExcelSaveFileName.Size = new System.Drawing.Size(689, 20);
        this.txbExcelSaveFileName.TabIndex = 3;
        // 
        // btnSelectExcelSaveFileName
        // 
        this.btnSelectExcelSaveFileName.Location = new System.Drawing.Point(9, 52);
        this.btnSelectExcelSaveFileName.Name = "btnSelectExcelSaveFileName";
        this.btnSelectExcelSaveFileName.Size = new System.Drawing.Size(102, 23);
        this.btnSelectExcelSaveFileName.TabIndex = 2;
        this.btnSelectExcelSaveFileName.Text = "Επιλογή αρχείου";
        this.btnSelectExcelSaveFileName.UseVisualStyleBackColor = true;
        this.btnSelectExcelSaveFileName.Click += new System.EventHandler(this.BtnSelectExcelSaveFileName_Click);
        // 
        // noButton
        // 
        this.noButton.Location = new System.Drawing.Point(636, 626);
        this.noButton.Name = "noButton";
        this.noButton.Size = new System.Drawing.Size(75, 23);
        this.noButton.TabIndex = 31;
        this.noButton.Text = "Cancel";
        this.noButton.UseVisualStyleBackColor = true;
        this.noButton.Click += new System.EventHandler(this.cancelButton_Click);
        // 
        // yesButton
        // 
        this.yesButton.Location = new System.Drawing.Point(555, 626);
        this.yesButton.Name = "yesButton";
        this.yesButton.Size = new System.Drawing.Size(75, 23);
        this.yesButton.TabIndex = 32;
        this.yesButton.Text = "OK";
        this.yesButton.UseVisualStyleBackColor = true;
        this.yesButton.Click += new System.EventHandler(this.okButton_Click);
        // 
        // frmParameters
        // 
        this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
        this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
        this.ClientSize = new System.Drawing.Size(734, 661);
        this.Controls.Add(this.yesButton);
        this.Controls.Add(this.noButton);
        this.Controls.Add(this.tabControl1);
        this.Controls.Add(this.lblPolylineDirection);
        this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
        this.MaximizeBox = false;
        this.MaximumSize = new System.Drawing.Size(750, 700);
        this.MinimizeBox = false;
        this.MinimumSize = new System.Drawing.Size(750, 700);
        this.Name = "frmParameters";
        this.Text = "Ρυθμίσεις";
        this.Load += new System.EventHandler(this.Parameters_Load);
        this.groupBox1.ResumeLayout(false);
        this.groupBox1.PerformLayout();
        this.groupBox2.ResumeLayout(false);
        this.groupBox2.PerformLayout();
        this.groupBox3.ResumeLayout(false);
        this.groupBox3.PerformLayout();
        this.pnlCoords.ResumeLayout(false);
        this.pnlCoords.PerformLayout();
        this.pnlDists.ResumeLayout(false);
        this.pnlDists.PerformLayout();
        this.pnlAreas.ResumeLayout(false);
        this.pnlAreas.PerformLayout();
        this.pnlDiorthosi.ResumeLayout(false);
        this.pnlDiorthosi.PerformLayout();
        this.tabControl1.ResumeLayout(false);
        this.tabPageGeneralSettings.ResumeLayout(false);
        this.tabPageNameTypes.ResumeLayout(false);
        this.tabPageTableSettings.ResumeLayout(false);
        this.tabPageDasika.ResumeLayout(false);
        this.tabPageDasika.PerformLayout();
        this.tbpExcelInfo.ResumeLayout(false);
        this.tbpExcelInfo.PerformLayout();
        ((System.ComponentModel.ISupportInitialize)(this.nudNumberOfDecimals)).EndInit();
        this.ResumeLayout(false);
        this.PerformLayout();
    }

    #endregion
}
}
