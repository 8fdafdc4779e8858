/*
 * Registers the plugin's CAD commands for preparing, checking, cleaning, measuring and delivering
 * cadastral diagram drawings, together with the helpers they share. Every command except
 * KTMLOADMENU and KtShowLicense first calls CheckLicenseAndUpdate, then prompts on the editor,
 * reads drawing layers as NetTopologySuite geometries, processes them (snapping, noding,
 * polygonizing, rebuilding polygon topology) and writes new entities back. The checking commands
 * load the layer catalogue with GetKthmClasses, run CheckErrorPhase1 and then CheckErrorPhase2.
 * CheckErrorPhase2 stores the parsed drawing in the dwgtype field, which ComputeDgmFromPst,
 * CreateAreas and the list builders read afterwards, so that check must run first.
 * ToleranceInsertion sets the toler field in each checking command, and later geometry cleanup in
 * the same instance reuses it.
 */
using GeoAPI.Geometries;
using NetTopologySuite.Geometries;
using Sydevex.Maps.Dwg;
using Sydevex.Maps.Extensions;
using Sydevex.Maps.Topology;
using Sydevex.WinForm;
using SydevexCadInstallationCommons;
using ElmeRo.Attributes;
using Gssoft.Gscad.DatabaseServices;
using Gssoft.Gscad.EditorInput;
using Gssoft.Gscad.Runtime;
using Ionic.Zip;
using KtimaDGM.Classes;
using KtimaDGM.Properties;
using KtimaDGM.UI;
using SharpMap.Data;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using System.Windows.Forms;
using Application = Gssoft.Gscad.ApplicationServices.Application;
using Entity = Gssoft.Gscad.DatabaseServices.Entity;
using Exception = System.Exception;
using Point3d = Gssoft.Gscad.Geometry.Point3d;
using Polyline = Gssoft.Gscad.DatabaseServices.Polyline;

namespace KtimaDGM
{
    [CadCommandContainerAttribute]
    public partial class Commands
    {
        /// <summary>
        /// Tolerance for cleanup and topology. It starts from the saved setting and is replaced by
        /// ToleranceInsertion's value in each command that asks for it, so GetKaek and
        /// PolylineWithNewOrigin use whatever value this instance last held.
        /// </summary>
        double toler = Settings.Default.ToleranceValue;
        /// <summary>
        /// Tolerances tried in turn by CheckErrors in Automatic mode, coarsest first; the errors of
        /// all three runs are merged.
        /// </summary>
        static readonly double[] tolerValues = { 0.001, 0.0001, 0.00001 };
        /// <summary>
        /// The parsed drawing from the last CheckErrorPhase2 call. ComputeDgmFromPst, CreateAreas,
        /// GeotemsForDasika and geotemsLstForAllTypes read it, so that call must have run first.
        /// </summary>
        DwgType dwgtype;
        /// <summary>
        /// Static, so all instances share it; CheckLicenseAndUpdate configures and runs it at most
        /// once per process, guarded by _hasBeenUpdated.
        /// </summary>
        private static readonly Updater _updater =
           new Updater("ktimadgm");
        /// <summary>
        /// The open error window, kept so that a new check can close the previous window before
        /// showing its own.
        /// </summary>
        KtimaDGM.UI.frmMessages formMessages;
        //Constructor
        public Commands()
        {

        }

        [Gssoft.Gscad.Runtime.CommandMethod("KTM_CreateLayers")]
        public void CreateLayers()
        {
            HelpingTools help = new HelpingTools();
            // Stops the command when the license does not unlock; the same guard opens every user
            // command in this class.
            if (!CheckLicenseAndUpdate())
            {
                return;
            }
            help.CreateLayersToCAD();
        }

        [Gssoft.Gscad.Runtime.CommandMethod("KTM_CheckKtimaDwg")]
        public void CheckKtimaDwg()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            // The chosen keyword is later parsed into TopoTypeEnum, so each keyword must match an
            // enum member name. Enter (status None) reuses the saved type shown in angle brackets.
            PromptKeywordOptions typeOfNumericalRoundOption = new PromptKeywordOptions("");
            typeOfNumericalRoundOption.Message = string.Format("\nΕισάγετε τον τύπο του διαγράμματος <{0}> ", Settings.Default.TopoType);
            typeOfNumericalRoundOption.Keywords.Add("Topo");
            typeOfNumericalRoundOption.Keywords.Add("dgmPraksi");
            typeOfNumericalRoundOption.Keywords.Add("dgmDiorthosi");
            typeOfNumericalRoundOption.Keywords.Add("dgmDASika");
            typeOfNumericalRoundOption.AllowNone = true;
            PromptResult topoTypePromptResult = Active.Editor.GetKeywords(typeOfNumericalRoundOption);
           
            string topoTypeEnumString = topoTypePromptResult.StringResult.ToString();

            // Both OK and None continue; any other status, such as Escape, ends the command at the
            // final else.
            if (topoTypePromptResult.Status == PromptStatus.OK || topoTypePromptResult.Status == PromptStatus.None)
            {
                if (topoTypePromptResult.Status == PromptStatus.None) { topoTypeEnumString = Settings.Default.TopoType; }
                // The type is saved so it becomes the default offered by the next prompt.
                Settings.Default.TopoType = topoTypeEnumString;
                Settings.Default.Save();

                TopoTypeEnum topoType;
                // The TryParse result is not checked: for a string that matches no member,
                // topoType keeps the enum's default value.
                Enum.TryParse(topoTypeEnumString, out topoType);
                // Only the dgmPraksi branch can set this to true; every other diagram type is
                // checked with false.
                bool IsAtKtima = false;
                var tolerance = ToleranceInsertion();   //The value and the type are returned
                this.toler = tolerance.Item1;
                string tolerType = tolerance.Item2;

                List<KthmClass> lst=new List<KthmClass>();
                // ToleranceInsertion returns -99 when the user escapes, which ends the command
                // here before phase 1 runs.
                if (this.toler <= 0) { return; }//press escape
                try
                {
                    lst = GetKthmClasses();
                }
                catch (KthmClass.InvalidPolygonException ex)
                {
                    System.Windows.Forms.MessageBox.Show(ex.Message, "Alert", MessageBoxButtons.OK, MessageBoxIcon.Error);
                    return;
                }
                // dgmPraksi also asks whether the parcel lies inside or outside the area where the
                // cadastre operates; only eNtos sets IsAtKtima.
                if (topoType == TopoTypeEnum.dgmPraksi)
                {
                  
                    PromptKeywordOptions locationOfPsta = new PromptKeywordOptions("");
                    locationOfPsta.Message = "\nΤο γεωτεμάχιο βρίσκεται εντός ή εκτός περιοχής λειτουργίας Κτηματολογίου;";
                    locationOfPsta.Keywords.Add("eNtos");
                    locationOfPsta.Keywords.Add("eKtos");
                  
                    locationOfPsta.AllowNone = false;

                    PromptResult locationOfPstaPr = Active.Editor.GetKeywords(locationOfPsta);
                    KthmClass.EntosEktosSxediouEnum locOfPstaEnum;
                    // The answer is parsed before its status is tested; a cancelled prompt then
                    // reaches the Cancel test below and the command ends.
                    Enum.TryParse(locationOfPstaPr.StringResult, out locOfPstaEnum);
                    if (locOfPstaEnum == KthmClass.EntosEktosSxediouEnum.eNtos) { IsAtKtima = true; }
                    if (locationOfPstaPr.Status != PromptStatus.Cancel)
                    {
                        // Phase 2 runs only when phase 1 found no layer errors. When phase 2 finds
                        // errors it opens its own window, and this method shows no further
                        // message.
                        if (CheckErrorPhase1(lst) == 0)
                        {
                            if (CheckErrorPhase2(lst, topoType, IsAtKtima, tolerType) == 0 )
                                
                            {
                                MessageBox.Show("Δεν βρέθηκαν προβλήματα", "", MessageBoxButtons.OK,MessageBoxIcon.Information);
                                return;
                            }
                        } else
                        {
                            MessageBox.Show("Παρουσιάστηκαν σφάλματα. Ελέξτε το παράθυρο μηνυμάτων του AutoCAD για αναλυτική περιγραφή", "",
                                  MessageBoxButtons.OK, MessageBoxIcon.Information);
                            return;
                        }

                    }
                    else
                    {
                        return;
                    }
                }
                else //topoType != TopoTypeEnum.dgmPraksi
                {
                    // Same two-phase order as the dgmPraksi branch, with IsAtKtima left false.
                    if (CheckErrorPhase1(lst) == 0)
                    {
                        if (CheckErrorPhase2(lst, topoType, IsAtKtima, tolerType) == 0)
                        {
                            MessageBox.Show("Δεν βρέθηκαν προβλήματα", "", MessageBoxButtons.OK,
                                MessageBoxIcon.Information);
                            return;
                        }
                    } else
                    {
                        MessageBox.Show("Παρουσιάστηκαν σφάλματα. Ελέξτε το παράθυρο μηνυμάτων του AutoCAD για αναλυτική περιγραφή", "",
                                MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }
                }
            } else return;
        }

        [Gssoft.Gscad.Runtime.CommandMethod("KTM_CleanUp")]
        public void CleanUp()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            // Starts from the saved snapping tolerance. Enter keeps it, and the value is written
            // back only after every cleanup step has run.
            Double precValue = Settings.Default.defaultPrecisionValue;
            PromptDoubleOptions numberOptions = new PromptDoubleOptions(string.Format("\n Επιλέξτε την τιμή της ανοχής για το Snapping <{0}>",
                Settings.Default.defaultPrecisionValue.ToString("N8")));
            numberOptions.AllowNegative = false; numberOptions.AllowNone = true; numberOptions.AllowZero = false;
            PromptDoubleResult precResult = Active.Editor.GetDouble(numberOptions);
            if (precResult.Status == PromptStatus.OK) { precValue = precResult.Value; }
            // The steps run in a fixed order: the BOUND layers, then lines become polylines, then
            // the layer pairs, then layers snapped to TOPO_PROP, and finally the _FINAL layers.
            // TOPO_PROP and TOPO_PROP_NEW are only read by these calls and serve as the base the
            // other layers are noded to.
            if (precResult.Status == PromptStatus.OK || precResult.Status == PromptStatus.None)
            {
                //bound impl-unimpl
                CleanUpBoundImplUnimpl(precValue);

                // After this conversion, each pair call below cleans both layers, erases their
                // originals and returns the cleaned lines, first for PST_KAEK with DGM_PROP_FINAL
                // and then for AREA_D with AREA_A. AppendAllDistinctsPolylinesInLst then redraws
                // each line on the layer named in its UserData.
                ConvertLinesToPolylines();

                //pst kaek - dgm prop final
               
                CleanUpBetweenTwoLayers(precValue, out List<ILineString> pstKaek, "PST_KAEK", out List<ILineString> dgm_prop_final,"DGM_PROP_FINAL");            
                
                //append PST_KAEK
                AppendAllDistinctsPolylinesInLst(pstKaek);

                //append DGM_PROP_FINAL
                AppendAllDistinctsPolylinesInLst(dgm_prop_final);

                //area_d - area_a
              
                CleanUpBetweenTwoLayers(precValue, out List<ILineString> areaD, "AREA_D", out List<ILineString> areaA,"AREA_A");
                //append areas
                AppendAllDistinctsPolylinesInLst(areaD);
                // Each following CleanUpGivenToBaseLayer call erases its given layer and returns
                // the lines noded to the base layer, or null when the given layer has no lines;
                // AppendAllDistinctsPolylinesInLst skips null.
                AppendAllDistinctsPolylinesInLst(areaA);

                //vst - snap & node with topo_prop
                AppendAllDistinctsPolylinesInLst(CleanUpGivenToBaseLayer(precValue, "VST", "TOPO_PROP"));

                //bld - snap & node with topo_prop
                AppendAllDistinctsPolylinesInLst(CleanUpGivenToBaseLayer(precValue, "BLD", "TOPO_PROP"));

                //EAS - snap & node with topo_prop
                AppendAllDistinctsPolylinesInLst(CleanUpGivenToBaseLayer(precValue, "EAS", "TOPO_PROP"));

                //topo_prop_new - snap & node with the final layers
                List<IGeometry> topoPropNewTest = HelpingTools.ReadLineGeometry("TOPO_PROP_NEW");
               
                // These lists can end up null when their given layer is empty; the append calls
                // below accept that.
                List<ILineString> TopoPropNew = new List<ILineString>();
                List<ILineString> TopoEas = new List<ILineString>();
                // VST_FINAL and EAS_FINAL are noded to TOPO_PROP_NEW when that layer holds any
                // line geometry, otherwise to TOPO_PROP.
                if (topoPropNewTest.Count>0)
                {

                    TopoPropNew = CleanUpGivenToBaseLayer(precValue, "VST_FINAL", "TOPO_PROP_NEW");
                    TopoEas = CleanUpGivenToBaseLayer(precValue, "EAS_FINAL", "TOPO_PROP_NEW");
                }
                else
                {
                    TopoPropNew = CleanUpGivenToBaseLayer(precValue, "VST_FINAL", "TOPO_PROP");
                    TopoEas = CleanUpGivenToBaseLayer(precValue, "EAS_FINAL", "TOPO_PROP");
                }
                AppendAllDistinctsPolylinesInLst(TopoPropNew);
                AppendAllDistinctsPolylinesInLst(TopoEas);
                // Saved only at the end, so an exception during cleanup leaves the previous
                // default in place.
                Settings.Default.defaultPrecisionValue = precValue;
                Settings.Default.Save();
            }

        }

        [Gssoft.Gscad.Runtime.CommandMethod("KTM_PrepareDwg")]
        public void PrepareDWG()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            var prepareForm = new frmPrepareDwg();
            // Cancelling the dialog ends the command before anything in the drawing changes.
            if (prepareForm.ShowDialog() != DialogResult.OK) { return; }
            (var imagesDetachedCount, var lockedImagesCount) =
                (0, 0);
            (var xrefsBoundCount, var failedCounts) = (0, 0);
            (var blocksExplodedCount, var lockedBlocksCount) = (0, 0);
            (int, int) xrefsDetachedCounts = (0, 0);
            (int, int) oleCounts = (0, 0);
            (int, int) proxyCounts = (0, 0);


           // Repeats every enabled operation until a whole pass removes, explodes or binds
           // nothing. limit is set to true at the top of each pass, and any operation that changed
           // something sets it back to false.
           bool limit = false;
            while (!limit)
            {
                limit = true;

                //detach images
                if (prepareForm.returnDetachAllImages)
                {
                    var (countFoundImages, countLockedImages) = Active.DetachAllImages();
                    imagesDetachedCount += countFoundImages;
                    // Found counts accumulate over the passes, while locked counts are
                    // overwritten, so the report shows the locked figures of the last pass. The
                    // same holds for the OLE and proxy counts below.
                    lockedImagesCount = countLockedImages;
                    if(countFoundImages > 0) { limit = false; }
                }

                //explode blocks
                if (prepareForm.returnExplodeAllBlocks)
                {
                  
                    var (countExplodedBlocks, countLockedBlocks) = Active.BurstAllBlocks();
                    blocksExplodedCount += countExplodedBlocks;
                    lockedBlocksCount = countLockedBlocks;
                    if (countExplodedBlocks > 0) { limit = false; }
                }
                //detach ole
                if (prepareForm.returnDetachAllOLE)
                {
                    var (countRemovedOle, countLockedOle) =
                        Active.DetachAllOle();
                    oleCounts.Item1 += countRemovedOle;
                    oleCounts.Item2 = countLockedOle;
                    if (countRemovedOle > 0) { limit = false; }
                }
                //proxy count
                if (prepareForm.returnRemoveAllProxy)
                {
                    var (countRemovedProxy, countLockedProxy) =
                        Active.RemoveAllProxy();
                    proxyCounts.Item1 += countRemovedProxy;
                    proxyCounts.Item2 = countLockedProxy;
                    if (countRemovedProxy > 0) { limit = false; }
                }

                //bind xrefs
                if (prepareForm.returnBindAllXrefs)
                {
                    // Binding and detaching xrefs exclude each other: when both options are set,
                    // only binding runs. A bind exception is shown, and the pass goes on without
                    // this step clearing limit.
                    try
                    {
                        var (bindCount, bindLockedCount) = Active.BindAllXrefs();
                        xrefsBoundCount += bindCount;
                        failedCounts += bindLockedCount;
                        if (bindCount > 0) { limit = false; }
                    }
                    catch (Exception e)
                    {
                        MessageBox.Show("Could Not Bind. Error message :" + e.Message, "", MessageBoxButtons.OK,
                            MessageBoxIcon.Error);
                    }

                }
                //detach xrefs
                else if (prepareForm.returnDetachAllXrefs)
                {
                    var (countFound, countLockedLayerFound) = Active.DetachAllXrefs();
                    xrefsDetachedCounts.Item1 += countFound;
                    // Unlike the other locked counts, this one accumulates across passes.
                    xrefsDetachedCounts.Item2 += countLockedLayerFound;
                    if (countFound > 0) { limit = false; }
                }
            }

            // Totals over all passes, written to the command line.
            Active.Editor.WriteMessage(
                        "\n" + $"Detached {imagesDetachedCount} image(s), Detached {xrefsDetachedCounts.Item1} xref(s), Detached {oleCounts.Item1} OLE , " +
                        $"Removed {proxyCounts.Item1} Proxy Entities, Binded {xrefsBoundCount} xref(s), Exploded {blocksExplodedCount} block(s)");


            // The locked report appears only when images or blocks were locked, although it also
            // prints the locked OLE and proxy counts.
            if (lockedImagesCount > 0 || lockedBlocksCount > 0)
            {
                Active.Editor.WriteMessage(
                    "\n" + $"On Locked Layer : {lockedImagesCount} image(s) , {lockedBlocksCount} block(s), " +
                    $"{oleCounts.Item2} OLE, {proxyCounts.Item2} Proxy Entities to Explode");
            }
        }

        [Gssoft.Gscad.Runtime.CommandMethod("KTM_CreateHash")]
        public void CreateHash()
        {

            if (!CheckLicenseAndUpdate())
            {
                return;
            }
            var hashOp = new KtimaDGM.Classes.HashOperations();
            string dxfPath = null;
            SaveFileDialog fileDlg = new SaveFileDialog();
            fileDlg.Filter = "DXF files |*.dxf";
            // A saved drawing proposes its own name and folder; an unsaved one leaves the dialog
            // defaults.
            if (File.Exists(Active.Database.Filename))
            {
                fileDlg.FileName = Path.GetFileNameWithoutExtension(Active.Database.Filename) + ".dxf";
                fileDlg.InitialDirectory = Path.GetDirectoryName(Active.Database.Filename);
            }

            if (fileDlg.ShowDialog() != DialogResult.OK) return;
            dxfPath = fileDlg.FileName;

            try
            {
                // Writes the drawing as DXF with 16 decimal places in the AC1800 format. The hash
                // is computed from this file, so it matches this exact export only.
                Active.Database.DxfOut(dxfPath, 16, DwgVersion.AC1800);
            }
            catch (System.Exception ex)
            {
                MessageBox.Show("Σφάλμα κατά τη δημιουργία του dxf: " + ex.Message, "",
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            var hash = hashOp.CreateHash(dxfPath);
            MigraDoc.DocumentObjectModel.Document hashPdf = hashOp.GetHashPdf(hash);

            // Paths derived from the DXF name: for example, plan.dxf gives plan-dxfcode.pdf for
            // the hash report and plan-dxfcode-signed.pdf for its signed copy, in the same folder.
            var pdfPath = Path.Combine(Path.GetDirectoryName(dxfPath), Path.GetFileNameWithoutExtension(dxfPath) + "-dxfcode.pdf");

            var newPdfPath = Path.Combine(Path.GetDirectoryName(pdfPath), Path.GetFileNameWithoutExtension(pdfPath) + "-signed.pdf");
            try
            {
                hashOp.SavePdf(pdfPath, hashPdf);
                // The sign form receives a two-column array of source and destination pdf paths.
                // Saving and signing share one catch, so a failed save skips the form.
                var hashPdfSign = new KtimaDGM.Utils.PdfSign.FrmPdfSign(new String[,] { { pdfPath, newPdfPath } });
                hashPdfSign.ShowDialog();
            }
            catch (System.Exception ex)
            {
                MessageBox.Show("Σφάλμα κατά τη δημιουργία του pdf: " + ex.Message, "",
                MessageBoxButtons.OK, MessageBoxIcon.Error);
            }

        }

        [Gssoft.Gscad.Runtime.CommandMethod("KTM_SignAndZip")]
        public void SignAndZip()
        {

            if (!CheckLicenseAndUpdate())
            {
                return;
            }
            var hashOp = new KtimaDGM.Classes.HashOperations();
            string pdfPath = null;
            OpenFileDialog file = new OpenFileDialog();
            file.Filter = "PDF files |*.pdf";
            // Existence is tested on Filename, while the proposed name and folder come from
            // OriginalFileName.
            if (File.Exists(Active.Database.Filename))
            {
                file.FileName = Path.GetFileNameWithoutExtension(Active.Database.OriginalFileName) + ".pdf";
                file.InitialDirectory = Path.GetDirectoryName(Active.Database.OriginalFileName);

            }
            if (file.ShowDialog() != DialogResult.OK)
                return;
            pdfPath = file.FileName;


            //Create folder for zip files if not there
            string folderPathParent = Path.GetDirectoryName(pdfPath);
            // The Paradotea-Sign deliverables folder beside the chosen pdf is created when
            // missing; CreateDirectory does nothing if it already exists.
            Directory.CreateDirectory(folderPathParent + "\\Paradotea-Sign");
            string folderPathZip = folderPathParent + "\\Paradotea-Sign";

            // Attribute version number to future zip file
            String highestV = NextVersionName(pdfPath, folderPathParent, folderPathZip);

            // Example for a chosen pdf \w\plan.pdf with next version plan_v001: the DXF goes to
            // \w\plan_v001.dxf, the hash pdf to %TEMP%\Hash\plan_v001-hashcode.pdf and its signed
            // copy to %TEMP%\Hash\plan_v001.pdf. The signed user pdf goes to %TEMP%\plan_v001.pdf,
            // and the zip to \w\Paradotea-Sign\plan_v001.zip.
            string versionPathBesidePdf = Path.Combine(Path.GetDirectoryName(pdfPath), Path.GetFileNameWithoutExtension(highestV));


            //temp folder on %temp%
            string versionPathOnTemp = Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(highestV));
            Directory.CreateDirectory(Path.GetTempPath() + "Hash");
            string versionPathInTempHash = Path.GetTempPath() + "Hash\\" + Path.GetFileNameWithoutExtension(highestV);

            string dxfPathOnCad = versionPathBesidePdf + ".dxf";

            try
            {
                Active.Database.DxfOut(dxfPathOnCad, 16, DwgVersion.AC1800);
            }
            catch (System.Exception ex)
            {
                MessageBox.Show("Σφάλμα κατά τη δημιουργία του dxf: " + ex.Message, "",
                        MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            // The hash comes from the same DXF that is later put into the zip, so that file must
            // not change between these steps.
            var hashtemp = hashOp.CreateHash(dxfPathOnCad);
            var hashPdftemp = hashOp.GetHashPdf(hashtemp);

            var hashPdfPathTemp = versionPathInTempHash + "-hashcode.pdf";
            // Removes the 13 characters of "-hashcode.pdf" and appends ".pdf", so the signed hash
            // pdf takes the bare version name inside the Hash temp folder.
            var signedHashPdfPath = hashPdfPathTemp.Remove(hashPdfPathTemp.Length - 13) + ".pdf";

            //copy file to temp with the new name
            string pdfPathOnTemp = Path.Combine(Path.GetTempPath(), Path.GetFileNameWithoutExtension(versionPathOnTemp) + ".pdf");

            try
            {
                hashOp.SavePdf(hashPdfPathTemp, hashPdftemp);
                String[,] pdfStringsToSign = { { pdfPath, pdfPathOnTemp }, { hashPdfPathTemp, signedHashPdfPath } };
                string zipPath = "";

                // Both pdfs are signed in one dialog; any result other than OK ends the command
                // without a zip.
                if (new KtimaDGM.Utils.PdfSign.FrmPdfSign(pdfStringsToSign).ShowDialog() == DialogResult.OK)
                {
                    zipPath = Path.Combine(folderPathZip, highestV + ".zip");

                    // The zip holds only the signed hash pdf and the DXF, both at its root (empty
                    // directory path), with names stored as UTF-8.
                    ZipFile zip = new ZipFile(Encoding.UTF8);
                    zip.AddFile(signedHashPdfPath, "");
                    zip.AddFile(dxfPathOnCad, "");

                    // An existing zip with this name is overwritten only after the user confirms;
                    // declining ends the command.
                    if (File.Exists(zipPath))
                    {
                        if (MessageBox.Show("Υπάρχει ήδη αρχείο με την ίδια ονομασία. Είστε σίγουροι πως επιθυμείτε ανικατάσταση του υπάρχοντος αρχείου;",
                        "Alert", MessageBoxButtons.YesNo, MessageBoxIcon.Warning) == DialogResult.Yes)
                        {
                            try
                            {
                                zip.Save(zipPath);
                                MessageBox.Show("Η δημιουργία των αρχείων πραγματοποιήθηκε επιτυχώς!",
                                    "", MessageBoxButtons.OK, MessageBoxIcon.Information);
                            }
                            catch (System.Exception ex)
                            {
                                MessageBox.Show("Σφάλμα κατά τnν αποθήκευση του αρχείου zip : \n" + ex.Message, "Alert", MessageBoxButtons.OK, MessageBoxIcon.Error);
                                return;
                            }
                        }
                        else { return; }
                    }
                    else
                        {
                        try
                        {
                            zip.Save(zipPath);
                            MessageBox.Show("Η δημιουργία των αρχείων πραγματοποιήθηκε επιτυχώς!",
                               "", MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }
                        catch (System.Exception ex)
                        {
                            MessageBox.Show("Σφάλμα κατά τnν αποθήκευση του αρχείου zip : \n" + ex.Message, "Alert", MessageBoxButtons.OK, MessageBoxIcon.Error);
                            return;
                        }
                    }

                    // The signed user pdf is copied next to the zip under the same name with .pdf,
                    // replacing any file already there.
                    string destinationPath = Path.Combine(new string[] {
                            zipPath.Replace(".zip", ".pdf") });
                    if(!File.Exists(destinationPath)) { File.Copy(pdfPathOnTemp, Path.Combine(new string[] { destinationPath }));}
                    else {

                        if (zipPath != "")
                        {
                            File.Delete(destinationPath);
                            
                        }
                        File.Copy(pdfPathOnTemp, Path.Combine(new string[] { destinationPath }));
                    }
                }
                else { return; }

            }
            catch (System.Exception ex)
            {
                MessageBox.Show("Σφάλμα κατά τη δημιουργία του pdf: " + ex.Message + "\n\n" + ex.StackTrace, "",
                MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }


            // The DXF beside the pdf is removed once it is in the zip; the earlier returns leave
            // it in place.
            File.Delete(dxfPathOnCad);

        }

        /// <summary>
        /// The name "&lt;pdf name&gt;_vNNN" of the next deliverable: one past the highest version found beside the pdf
        /// and in the zip folder.
        /// </summary>
        internal static string NextVersionName(string pdfPath, string folderPathParent, string folderPathZip)
        {
            // Collects names without extension from the pdf's folder (only names longer than 8
            // characters) and from the zip folder, then keeps those that end in _v followed by
            // three digits.
            List<string> dgmFileNames = Directory.GetFiles(folderPathParent)
                .Select(Path.GetFileNameWithoutExtension)
                .Where(x => x.Length > 8)
                .ToList();
            dgmFileNames.AddRange(Directory.GetFiles(folderPathZip).Select(Path.GetFileNameWithoutExtension).ToList());
            List<string> dgmFileLastNames = dgmFileNames.Where(x => Regex.Match(x, @"_v\d\d\d$").Success).ToList();
            String highestV = Path.GetFileNameWithoutExtension(pdfPath) + "_v000";
            if (dgmFileLastNames.Count != 0)
            {

                // The name with the highest three-digit number is taken whatever its base, so a
                // versioned file of another drawing in either folder can supply the base name.
                highestV = dgmFileLastNames.OrderByDescending(i => int.Parse(i.Substring(i.Length - 3))).ToList().FirstOrDefault();


            }
            // Counts up from 1, replacing the last three digits, until the name is not among those
            // found; the result is the lowest free number under the chosen base. Example:
            // plan_v001 and plan_v002 exist, so the highest is plan_v002; 1 and 2 are taken and
            // plan_v003 is returned. With v001 and v003, v002 is returned. With no versioned
            // files, plan_v000 becomes plan_v001.
            int floor = 0;
            do
            {
                floor++;
                highestV = highestV.Substring(0, highestV.Length - 3) + floor.ToString("000");
            }
            while (dgmFileLastNames.Any(x => x == highestV));
            return highestV;
        }

        #region getkaek
        /// <summary>
        /// This command requests the selection of a Polyline which will
        /// form the boundary within which the KAEK polygons will be searched and presented
        /// </summary>
        [Gssoft.Gscad.Runtime.CommandMethod("KTM_GetKaek")]
        public void GetKaek()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            IGeometry polyGeom = null;
            PromptEntityOptions opt = new PromptEntityOptions("\nΕπιλέξτε την περιοχή αναζήτησης ");
            opt.SetRejectMessage("\nΗ οντότητα που επιλέξατε δεν είναι Polyline");
            opt.AddAllowedClass(typeof(Polyline), true);

            PromptEntityResult entRes = Active.Editor.GetEntity(opt);
            if (entRes.Status != PromptStatus.OK)
                return;

            using (Transaction acTrans = Active.Database.TransactionManager.StartTransaction())
            {
                // The prompt accepts only polylines, so the selected entity is one.
                Entity selEntity = acTrans.GetObject(entRes.ObjectId, OpenMode.ForRead) as Entity;
                Polyline selectedPolyline = selEntity as Polyline;
                var isClosed = false;
                // A polyline counts as closed when its Closed flag is set or its first and last
                // points coincide; the dialog is told which case applies.
                if (selectedPolyline.Closed || selectedPolyline.StartPoint == selectedPolyline.EndPoint)
                {
                    isClosed = true;
                }
                var frmGetKaek = new frmGetKaek(isClosed);

                if (frmGetKaek.ShowDialog() != DialogResult.OK)
                {
                    return;
                }

                //Polyline to polygon
                if (isClosed == true)
                {
                    // A closed selection becomes a polygon built from its vertex sequence, so the
                    // search area is the enclosed region; an open one stays a line geometry.
                    polyGeom = Active.LowConverter.GeometryFactory.CreatePolygon(Active.LowConverter.GetLineString(selectedPolyline).CoordinateSequence);
                }
                else
                {
                    polyGeom = Active.LowConverter.GetGeometry(selEntity);
                }
                double textHeight = frmGetKaek.ReturnTxtHeight;
                // Fetches the cadastral parcel results around the search geometry; textHeight is
                // passed along for their labels.
                List<GmlReader.Result> polysInArea = GetKaeks.GetKaeksMain(polyGeom, textHeight);
                // Only polygons that intersect the search geometry go into the cleanup, but a
                // centroid is made for every fetched result. Each centroid is an interior point,
                // so it lies inside its polygon, and it carries its Result as UserData for
                // FillResultsLst.
                var incomingPolyIntersectsOrWithinPolygons =
                    polysInArea.Where(x => x.Polygon.Intersects(polyGeom)).ToList();
                List<IPolygon> polygonsFromActualIntersectOrTouching = incomingPolyIntersectsOrWithinPolygons.Select(y => y.Polygon).ToList();

                var centroids = polysInArea.Select(x => new NetTopologySuite.Geometries.Point(x.Polygon.InteriorPoint.Coordinate) { UserData = x }).Cast<IPoint>().ToList();

                //Clean up selected area
                var topo = new PolygonTopology(CleanupOperations.CleanUp(polygonsFromActualIntersectOrTouching, toler, toler), centroids, -1);
                // process the result
                polysInArea = FillResultsLst(topo, centroids, polyGeom);

                // Draws the rebuilt results relative to the selected polyline, cropped or not
                // according to the dialog.
                HelpingTools.AppendResults(textHeight, selectedPolyline, frmGetKaek.ReturnIfCrop, polysInArea);

                // Summary: a warning gives the counts of clean and problematic polygons, an
                // information box reports when none were found, and otherwise the count goes to
                // the command line. The oldest update date is written when any clean polygon has a
                // date.
                if (polysInArea != null && polysInArea.Count != 0)
                {
                    var polysInAreaWithoutErrors = polysInArea.Where(x => !x.IsError);
                    int countWithoutErrors = polysInAreaWithoutErrors.Count();
                    int countProblematics = polysInArea.Where(x => x.IsError).Count();
                    var firstFilteredDate = polysInArea.OrderBy(x => x.Date).FirstOrDefault();

                    if (countProblematics != 0)
                    {
                        MessageBox.Show(string.Format("Βρέθηκαν {0} πολύγωνα ΚΑΕΚ και {1} προβληματικά πολύγωνα στην περιοχή αναζήτησης",
             countWithoutErrors, countProblematics), "", MessageBoxButtons.OK, MessageBoxIcon.Warning);
                    }
                    else if (countWithoutErrors == 0)
                    {
                        MessageBox.Show("Δεν βρέθηκαν πολύγωνα ΚΑΕΚ στην περιοχή αναζήτησης", "",
                        MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                    else
                    {
                        Active.Editor.WriteMessage(string.Format("\nΒρέθηκαν {0} πολύγωνα ΚΑΕΚ στην περιοχή αναζήτησης", countWithoutErrors), "",
                        MessageBoxButtons.OK, MessageBoxIcon.Information);
                    }
                    if (countWithoutErrors > 0)
                    {
                        if (polysInAreaWithoutErrors.Any(x => x.Date.HasValue))
                        {
                            Active.Editor.WriteMessage(string.Format("\nΠαλαιότερη ημερομηνία ενημέρωσης των πολυγώνων που εμφανίζονται: {0:d/M/yyyy}", firstFilteredDate.Date), "",
                            MessageBoxButtons.OK, MessageBoxIcon.Information);
                        }
                    }

                }
                else if (polysInArea.Count == 0)
                {
                    MessageBox.Show("Δεν βρέθηκαν πολύγωνα ΚΑΕΚ στην περιοχή αναζήτησης", "",
                    MessageBoxButtons.OK, MessageBoxIcon.Information);
                }

                acTrans.Commit();
            }

        }


        [Gssoft.Gscad.Runtime.CommandMethod("KTM_ComputeDgmFromPst")]
        public void ComputeDgmFromPst()
        {

            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            var tolerance = ToleranceInsertion();//The value and the type are returned
            this.toler = tolerance.Item1;
            string tolerType = tolerance.Item2;
            if (this.toler <= 0) { return; }//press escape
            List<KthmClass> lst = new List<KthmClass>();
            try
            {
                lst = GetKthmClasses();//get every type of class
            }
            catch (KthmClass.InvalidPolygonException ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
                return;
            }

            HelpingTools help = new HelpingTools();
            if (CheckErrorPhase1(lst) == 0)
            {

                bool IsAtKtima = true;

                // Runs phase 2 as dgmDiorthosi inside the cadastre area. It drops the messages
                // about missing AREA_D and AREA_A and the DGM_PROP_FINAL-against-PST_KAEK messages
                // at each of the three tolerances. This call also sets the dwgtype field used
                // below.
                if (CheckErrorPhase2(lst, TopoTypeEnum.dgmDiorthosi, IsAtKtima, tolerType, new List<string>
                {
                    "\nAREA_D : Δεν υπάρχει στο διάγραμμα",
                    "\nAREA_A : Δεν υπάρχει στο διάγραμμα",
                    "\nDGM_PROP_FINAL: Υπολείπεται της οντότητας PST_KAEK (τιμή ανοχής 0.001)",
                    "\nDGM_PROP_FINAL: Υπολείπεται της οντότητας PST_KAEK (τιμή ανοχής 0.0001)",
                    "\nDGM_PROP_FINAL: Υπολείπεται της οντότητας PST_KAEK (τιμή ανοχής 0.00001)"
                }) == 0)//check errors
                {


                    // The computation needs at least one parcel on each of DGM_PROP_FINAL and
                    // PST_KAEK.
                    if (dwgtype.GeotemsFinal.Count == 0 || dwgtype.GeotemsPst.Count == 0)
                    {

                        MessageBox.Show("Το διάγραμμα θα πρέπει να περιέχει τουλάχιστον ένα " +
                            "πολύγωνο στο layer DGM_PROP_FINAL και ένα στο layer PST_KAEK", "",
                            MessageBoxButtons.OK, MessageBoxIcon.Information);
                        return;
                    }

                    var computeDgm = new frmComputeDgm();
                    if (computeDgm.ShowDialog() != DialogResult.OK) { return; }

                    // dwgtype here is the instance field that CheckErrorPhase2 just set.
                    DrawDgmFromPst(dwgtype, computeDgm, help);
                }
            }
        }

        /// <summary>
        /// KTM_ComputeDgmFromPst after its dialog: the final parcels from the cadastre's parcels, redrawn on PST_KAEK and
        /// DGM_PROP_FINAL; parcels without a solution on DGM_PROP_FINAL-TO_EXAMINE.
        /// </summary>
        internal void DrawDgmFromPst(DwgType dwgtype, frmComputeDgm computeDgm, HelpingTools help)
        {
            List<Obdevik> Geotems = new List<Obdevik>();
            List<Obdevik> geotemsToExamine = new List<Obdevik>();
            using (Transaction acTrans = Active.Database.TransactionManager.StartTransaction())
            {
                // Label positions read from PST_KAEK; below they decide which polygons keep their
                // labels.
                List<IGeometry> txt = dwgtype.pst.TxtGeometries;

                //new dgm
                (var geotemsModFromDgmFinal, var geotemsToExamineFromDgmFinal) = help.ComputeDgmPropFinalFromPST(dwgtype.GeotemsPst, dwgtype.GeotemsFinal, txt);
                // The working set is the existing final parcels plus those
                // ComputeDgmPropFinalFromPST produced; parcels it could not solve are kept apart
                // for the examine layer.
                Geotems.AddRange(dwgtype.GeotemsFinal);
                Geotems.AddRange(geotemsModFromDgmFinal);
                geotemsToExamine = geotemsToExamineFromDgmFinal;

                List<IGeometry> allPlines = Geotems.Select(x => x.Poly).ToList();

                // Each centroid is an interior point of its parcel and carries the Obdevik as
                // UserData, so the topology can match cleaned polygons back to parcels.
                List<IPoint> allCentroidsWithPoliticalData = Geotems.Select(x => {

                    var point = new NetTopologySuite.Geometries.Point(x.Poly.InteriorPoint.Coordinate) { UserData = x };

                    return point; }).Cast<IPoint>().ToList();

                var topoPolyFromAllPlines = new PolygonTopology(CleanupOperations.CleanUp(allPlines, toler, toler), allCentroidsWithPoliticalData, -1);

                // Nodes the PST_KAEK polygons against the rebuilt parcel polygons; foundPolys is
                // what the later label and deletion tests use.
                var foundPolys = CleanupOperations.NodeGeometries
                    (dwgtype.GeotemsPst.Select(x => x.Poly), topoPolyFromAllPlines.ValidPolygons, toler);

                List<IPoint> centroidPstChanged = new List<IPoint>();

                //labels of the pst kaek polygons found
                List<Entity> labelsToErase = new List<Entity>();

                // Each PST label inside a found polygon is rebuilt as a new DBText at the dialog's
                // text height. These objects are not in the database until they are appended.
                foreach (var text in txt)
                {
                    if (foundPolys.Any(x => x.Contains(text)))
                    {
                        labelsToErase.Add(new DBText
                        {
                            TextString = DwgType.ReadText(text),
                            Position = new Point3d(text.Coordinate.X, text.Coordinate.Y, 0),
                            Height = computeDgm.ReturnTxtHeight,
                            Layer = "PST_KAEK",

                        });
                    }
                }

                Active.CreateLayer("DGM_PROP_FINAL", null, LineWeight.ByLineWeightDefault);

                List<Obdevik> geotemsPstToDelete = new List<Obdevik>();

                // The old DGM_PROP_FINAL and PST_KAEK content is erased only after everything
                // needed from it has been read into memory above.
                help.EraseObjectByLayer("DGM_PROP_FINAL");
                help.EraseObjectByLayer("PST_KAEK");

                //labels that are going to be redrawn
                List<Entity> labelsToAdd = new List<Entity>();

                // With the delete option, every PST parcel whose polygon equals a found polygon is
                // marked for removal. Without it nothing is marked, and all PST parcels and labels
                // are redrawn.
                foreach (var topoPoly in foundPolys)
                {
                    if (computeDgm.ReturnIfDelete)
                    {
                        geotemsPstToDelete.AddRange(dwgtype.GeotemsPst.Where
                            (x => x.Poly.Equals(topoPoly)));
                    }
                }

                foreach (var item in labelsToErase.Distinct())
                {
                    var txtGeom =
                          Active.LowGeometryFactory.CreatePoint(new Coordinate
                          {
                              X = ((DBText)item).Position.X,
                              Y = ((DBText)item).Position.Y
                          });

                    // A label is kept unless it lies inside a PST parcel marked for deletion.
                    if (!geotemsPstToDelete.Any(x => x.Poly.Contains(txtGeom)))
                    {
                        labelsToAdd.Add(item);
                    }
                }

                foreach (var label in labelsToAdd.Distinct())
                {
                    Active.AppendEntity(label);
                }

                // The unmarked PST parcels are cleaned again and given fresh interior-point
                // centroids.
                var geotemsToExamineComplement = dwgtype.GeotemsPst.Where(x => !geotemsPstToDelete.Any(y => y.Poly.Equals(x.Poly))).ToList().Select(k => k.Poly);

                centroidPstChanged = dwgtype.GeotemsPst.Where(x => !geotemsPstToDelete.Any(y => y.Poly.Equals(x.Poly))).ToList().Select(x => new NetTopologySuite.Geometries.Point(x.Poly.InteriorPoint.Coordinate) { UserData = x }).Cast<IPoint>().ToList();

                var pstDgmStill = new PolygonTopology(CleanupOperations.CleanUp(geotemsToExamineComplement, toler, toler), centroidPstChanged, -1);

                //redraw the pst kaek polygons that remain
                foreach (var geot in pstDgmStill.ValidPolygons)
                {
                    Entity pstPolyline = Active.LowReverseConverter.GetEntity("AcDbPolyline", geot.ExteriorRing);
                    pstPolyline.Layer = "PST_KAEK";
                    // A remaining polygon is redrawn only if one of those centroids lies inside
                    // it.
                    IPoint pstCentroid = centroidPstChanged.FirstOrDefault(x => geot.Contains(x));
                    if (pstCentroid != null)
                    {
                        Active.AppendEntity(pstPolyline);
                    }
                }

                // Polygons the topology found without a centroid are drawn on PST_KAEK with the
                // label ΤΡΥΠΑ at an interior point.
                foreach (var hole in pstDgmStill.PolygonsMissingCentroid)
                {
                    Entity holePolyline = Active.LowReverseConverter.GetEntity("AcDbPolyline", hole.ExteriorRing);
                    holePolyline.Layer = "PST_KAEK";
                    DBText holeText = new DBText
                    {
                        TextString = "ΤΡΥΠΑ",
                        Position = new Point3d(hole.InteriorPoint.X, hole.InteriorPoint.Y, 0),
                        Height = computeDgm.ReturnTxtHeight,
                        Layer = "PST_KAEK"
                    };
                    Active.AppendEntity(holePolyline);
                    Active.AppendEntity(holeText);
                }

                //polygons that contain a redrawn label
                List<IGeometry> dgmPolys = new List<IGeometry>();
                // Only parcel polygons that hold at least one kept label go into the new
                // DGM_PROP_FINAL topology.
                foreach (var poly in topoPolyFromAllPlines.ValidPolygons)
                {
                    if (labelsToAdd.Any(x => Active.LowGeometryFactory.CreatePoint(new Coordinate
                    {
                        X = ((DBText)x).Position.X,
                        Y = ((DBText)x).Position.Y
                    }).Within(poly)))
                    {
                        dgmPolys.Add(poly);
                    }
                }

                List<IPoint> dgmCentroids = dgmPolys.Select(x => new NetTopologySuite.Geometries.Point(x.InteriorPoint.Coordinate) { UserData = x }).Cast<IPoint>().ToList();

                var dgmTopology = new PolygonTopology(CleanupOperations.CleanUp(dgmPolys, toler, toler), dgmCentroids, -1);

                CleanupOperations.NodeGeometries(pstDgmStill.ValidPolygons, dgmTopology.ValidPolygons, toler);

                // Distinct drops repeated polygons. Each one that holds a kept label is drawn as
                // polylines on DGM_PROP_FINAL; polygons without a centroid are drawn there too,
                // with no label.
                foreach (var poly in dgmTopology.ValidPolygons.Distinct())
                {
                    if (labelsToAdd.Any(x => Active.LowGeometryFactory.CreatePoint(new Coordinate
                    {
                        X = ((DBText)x).Position.X,
                        Y = ((DBText)x).Position.Y
                    }).Within(poly)))
                    {
                        Active.AppendEntities(Active.LowReverseConverter.GetEntities(poly.ExteriorRing), "DGM_PROP_FINAL");
                    }
                }

                foreach (var hole in dgmTopology.PolygonsMissingCentroid)
                {
                    Active.AppendEntities(Active.LowReverseConverter.GetEntities(hole.ExteriorRing), "DGM_PROP_FINAL");
                }

                //polygons without a solution
                if (geotemsToExamine.Any())
                {
                    var examineLayer = new LayerWithColor { LayerName = "DGM_PROP_FINAL-TO_EXAMINE", LayerColor = 1 };
                    Active.CreateLayer(examineLayer.LayerName, examineLayer.CadColor, LineWeight.ByLineWeightDefault);
                    foreach (var obdevik in geotemsToExamine)
                    {
                        Active.AppendEntities(Active.LowReverseConverter.GetEntities(obdevik.Poly), examineLayer.LayerName);
                    }
                    Active.Editor.WriteMessage(string.Format("\nΔεν βρέθηκε λύση για {0} πολυγωνα που έχουν τοποθετηθεί στο Layer {1}",
                        geotemsToExamine.Count, examineLayer.LayerName));
                }

                //commit transaction
                acTrans.Commit();
            }
        }

        [Gssoft.Gscad.Runtime.CommandMethod("KTM_CreateAreas")]
        public void CreateAreas()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }
            //set default type of diagram to dgmDiorthosi
            TopoTypeEnum topoTypeSelected = TopoTypeEnum.dgmDiorthosi;
            // Only dgmDiorthosi and dgmDASika are offered. Escape ends the command, and any OK
            // answer other than dgmDASika keeps dgmDiorthosi.
            PromptKeywordOptions topoTypeOptions = new PromptKeywordOptions("");
            topoTypeOptions.Message = "\nΕισάγετε τον τύπο του διαγράμματος ";
            topoTypeOptions.Keywords.Add("dgmDiorthosi");
            topoTypeOptions.Keywords.Add("dgmDASika");
            topoTypeOptions.AllowNone = false;
            PromptResult topoTypePromptResult = Active.Editor.GetKeywords(topoTypeOptions);
            if (topoTypePromptResult.Status == PromptStatus.OK)
            {
                if (topoTypePromptResult.StringResult == "dgmDASika") { topoTypeSelected = TopoTypeEnum.dgmDASika; }
            }
            else return;//press escape

            var tolerance = ToleranceInsertion();//The value and the type are returned
            this.toler = tolerance.Item1;
            string tolerType = tolerance.Item2;


            if (this.toler <= 0) { return; }//press escape
            List<KthmClass> lst = new List<KthmClass>();
            try
            {
                lst = GetKthmClasses();//get every type of class
            }
            catch (KthmClass.InvalidPolygonException ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
                return;
            }
            if ((CheckErrorPhase1(lst) == 0))
            {
                // Messages about missing AREA_A, AREA_D or KORYFES layers, and about having
                // neither area layer, are dropped before the error count is tested.
                List<string> excludedMsgs = new List<string> {
                    "\nAREA_D : Δεν υπάρχει στο διάγραμμα",
                    "\nAREA_A : Δεν υπάρχει στο διάγραμμα",
                    "\nΤο διάγραμμα θα πρέπει να περιέχει τουλάχιστον ένα εκ των AREA_A και AREA_D",
                    "\nKORYFES : Δεν υπάρχει στο διάγραμμα"};

                bool IsAtKtima = true;

                if (CheckErrorPhase2(lst, topoTypeSelected, IsAtKtima, tolerType, excludedMsgs) == 0)
                {


                    // The panel gets the PST and final parcels except holes (code ΤΡΥΠΑ), plus the
                    // current toler. It is modeless, so the command returns while the panel stays
                    // open.
                    frmAreasPanel frm = new frmAreasPanel(dwgtype.GeotemsPst.Where(x => x.Code != "ΤΡΥΠΑ").ToList(), dwgtype.GeotemsFinal.Where(x => x.Code != "ΤΡΥΠΑ").ToList(), toler);

                    Application.ShowModelessDialog(frm);
                    return;
                }
            }
            else
            {
                MessageBox.Show("Παρουσιάστηκαν σφάλματα. Ελέξτε το παράθυρο μηνυμάτων του AutoCAD για αναλυτική περιγραφή", "",
                                  MessageBoxButtons.OK, MessageBoxIcon.Information);
            }
        }

        [Gssoft.Gscad.Runtime.CommandMethod("KTM_CreateDgmPropFinalFromLineXm")]
        public void CreateDgmPropFinal()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            var tolerance = ToleranceInsertion();//The value and the type are returned
            this.toler = tolerance.Item1;
            string tolerType = tolerance.Item2;
            if (this.toler <= 0) { return; }//press escape
            List<KthmClass> lst = new List<KthmClass>();
            try
            {
                lst = GetKthmClasses();
            }
            catch (KthmClass.InvalidPolygonException ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
                return;
            }

            // A local DwgType of type Topo is built and checked here, separately from the dwgtype
            // field that CheckErrorPhase2 sets; its parcels feed the computation below.
            DwgType dwg = new DwgType(TopoTypeEnum.Topo, lst);//init and load Geotems
            var validate = true;//validate the geometries, line rings and unique texts

            //validate bool determines if checklib will validate the gathered geotems
            dwg.Check(validate, toler);//Check the errors

            //since we take the errors intentionally we have to exclude them
            List<string> excludedMsgs = new List<string>(); excludedMsgs.AddRange(new List<string> {
                "\nDGM_PROP_FINAL: Υπολείπεται της οντότητας PST_KAEK (τιμή ανοχής 0.001)",
                "\nDGM_PROP_FINAL: Υπολείπεται της οντότητας PST_KAEK (τιμή ανοχής 0.0001)",
                "\nDGM_PROP_FINAL: Υπολείπεται της οντότητας PST_KAEK (τιμή ανοχής 0.00001)",
                "\nΥπάρχει οντότητα στο Layer LINE_XM, αλλά δεν υπάρχει στο Layer DGM_PROP_FINAL"
                });//exclude these message to avoid nonsolved problems
            // Both phases must pass, with the DGM_PROP_FINAL-against-PST_KAEK messages and the
            // LINE_XM-without-DGM_PROP_FINAL message excluded; validate is also passed as
            // CheckErrorPhase2's IsAtKtima flag.
            if (CheckErrorPhase1(lst) == 0 && CheckErrorPhase2(lst, TopoTypeEnum.Topo, validate, tolerType, excludedMsgs) == 0)
            {
                // The parcels come from the local dwg's GeotemsPst and GeotemsLineXm, not from the
                // dwgtype field.
                new HelpingTools().ComputeDgmPropFinalFromLineXm(dwg.GeotemsPst, dwg.GeotemsLineXm);//record dgm_prop_final from pst_kaek and line_xm
            }

        }

        [Gssoft.Gscad.Runtime.CommandMethod("KTM_CreateVstFinal")]
        public void CreateVstFinal()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            var tolerance = ToleranceInsertion();//The value and the type are returned
            this.toler = tolerance.Item1;
            string tolerType = tolerance.Item2;
            if (this.toler <= 0) { return; }//press escape
            List<KthmClass> lst = new List<KthmClass>();
            try
            {
                lst = GetKthmClasses();
            }
            catch (KthmClass.InvalidPolygonException ex)
            {
                System.Windows.Forms.MessageBox.Show(ex.Message);
                return;
            }
            DwgType dwg = new DwgType(TopoTypeEnum.Topo, lst);//init and load Geotems
            var validate = true;//validate the geometries, line rings and unique texts

            //validate bool determines if checklib will validate the gathered geotems
            dwg.Check(validate, toler);//Check the errors

            // Checked as dgmDiorthosi, excluding the messages about LINE_XM_VST without VST_FINAL
            // and about missing AREA_D, AREA_A or DGM_PROP_FINAL. On success, ComputeVstFinal gets
            // the local DwgType's PST, final and LINE_XM_VST parcels.
            if (CheckErrorPhase1(lst) == 0 && CheckErrorPhase2(lst, TopoTypeEnum.dgmDiorthosi, validate, tolerType, new List<string>
                {
                    "\nΥπάρχει οντότητα στο Layer LINE_XM_VST, αλλά δεν υπάρχει στο Layer VST_FINAL",
                    "\nAREA_D : Δεν υπάρχει στο διάγραμμα",
                    "\nAREA_A : Δεν υπάρχει στο διάγραμμα",
                    "\nDGM_PROP_FINAL : Δεν υπάρχει στο διάγραμμα"
                }) == 0)
            {
                new HelpingTools().ComputeVstFinal(dwg.GeotemsPst, dwg.GeotemsFinal, dwg.GeotemsLineXmVst);
            }

        }


        /// <summary>
        /// This command method picks a set of points, finds the closed polygons around them
        /// and presents their area
        /// </summary>
        [Gssoft.Gscad.Runtime.CommandMethod("KTM_GetBoundary")]
        public void GetBoundary()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            Editor ed = Active.Editor;

            PromptPointOptions opts = new PromptPointOptions("\n Επιλέξτε σημείο προς διερεύνηση ");
            opts.AllowNone = true;


            List<Point3d> pointCollection = new List<Point3d>();
            PromptResult choice;
            // Collects picked points until the user presses Enter (None); Escape (Cancel) discards
            // all of them and ends the command.
            do
            {
                PromptPointResult pr = ed.GetPoint(opts);
                if (pr.Status == PromptStatus.Cancel)
                {
                    return;
                }

                choice = pr;
                if (pr.Status == PromptStatus.OK)
                {
                    pointCollection.Add(pr.Value);
                }
            } while (choice.Status != PromptStatus.None);


            //case for zero selection
            if (!pointCollection.Any()) { return; }

            List<IGeometry> polys = new List<IGeometry>();

            var precMessage = DialogResult.OK;

            Database db = Active.Database;
            // Envelope takes min X, max X, min Y, max Y in that order, so the search is bounded by
            // the drawing extents. Polygons are formed from the lines that
            // HelpingTools.LinesFromDatabase returns.
            Envelope env = new Envelope(db.Extmin.X, db.Extmax.X, db.Extmin.Y, db.Extmax.Y);
            polys = Polygonizer.GetPolygons(pointCollection.Select((x) => { return new Coordinate(x.X, x.Y); }).ToList(), env, HelpingTools.LinesFromDatabase());                                                                                

            // When the number of polygons differs from the number of points, the user confirms
            // before drawing. For example, three points that yield two polygons trigger the
            // question, while three that yield three are drawn at once.
            if (polys.Any() && polys.Count != pointCollection.Count)
            {
                precMessage = MessageBox.Show(string.Format(
                    "Βρέθηκαν {0} κλειστά πολύγωνα για τα {1} σημείο που επιλέχθηκαν. Θέλετε να σχεδιαστούν;",
                    polys.Count, pointCollection.Count), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
            }
            else if (!polys.Any())
            {


                ed.WriteMessage("\n Δεν βρέθηκε κανένα κλειστό πολύγωνο");
                return;
            }
            if (polys.Count == pointCollection.Count || precMessage == DialogResult.Yes)
            {
                //Union geometries                 
                var unionResult = polys.Union();

                //Get valid polygons
                List<IPolygon> result = new List<IPolygon>();

                // Adjacent polygons merge in the union. Only polygon parts are kept, then
                // zero-length segments are removed and only polygons survive.
                for (int i = 0; i < unionResult.NumGeometries; i++)
                {
                    var targetPolygon = unionResult.GetGeometryN(i);
                    if (targetPolygon.OgcGeometryType != OgcGeometryType.Polygon) continue;
                    result.Add((IPolygon)targetPolygon);
                }

                result = CleanupOperations.DeleteZeroLengthSegments(result.Cast<IGeometry>()).Where(x => x.OgcGeometryType == OgcGeometryType.Polygon).Cast<IPolygon>().ToList();

                Active.AppendEntities(result.SelectMany(x => Active.LowReverseConverter.GetPolyline(x)), "");

                //Create results
                ed.WriteMessage("\nΔημιουργήθηκαν νέα πολύγωνα με εμβαδόν : ");
                // Areas are read from a second conversion of the same polygons and formatted with
                // #.###: 1234.5678 prints 1234.568 and 0.4 prints .4.
                foreach (var item in result.SelectMany(x => Active.LowReverseConverter.GetPolyline(x)))
                {
                    ed.WriteMessage("\n" + item.Area.ToString("#.###") + " τ.μ.");
                }
            }
        }


        /// <summary>
        /// This command method picks a set of points and draws the closed polygons around them
        /// formed by the DGM_PROP_FINAL and PST_KAEK lines
        /// </summary>
        [Gssoft.Gscad.Runtime.CommandMethod("KTM_GetBoundaryFromPstDgm")]
        public void GetBoundaryFromPstDgm()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }


            Editor ed = Active.Editor;

            PromptPointOptions opts = new PromptPointOptions("\n Επιλέξτε σημείο προς διερεύνηση ");
            opts.AllowNone = true;


            List<Point3d> pointCollection = new List<Point3d>();
            PromptResult choice;
            do
            {
                PromptPointResult pr = ed.GetPoint(opts);
                if (pr.Status == PromptStatus.Cancel)
                {
                    return;
                }

                choice = pr;
                if (pr.Status == PromptStatus.OK)
                {
                    pointCollection.Add(pr.Value);
                }
            } while (choice.Status != PromptStatus.None);


            //case for zero selection
            if (!pointCollection.Any()) { return; }

            List<IGeometry> polys = new List<IGeometry>();

            var precMessage = DialogResult.OK;

            Database db = Active.Database;
            Envelope env = new Envelope(db.Extmin.X, db.Extmax.X, db.Extmin.Y, db.Extmax.Y);
            // Same flow as GetBoundary, but polygons form only from the lines
            // HelpingTools.DgmPstLinesFromDatabase returns, and no areas are printed.
            polys = Polygonizer.GetPolygons(pointCollection.Select((x) => { return new Coordinate(x.X, x.Y); })
                .ToList(), env, HelpingTools.DgmPstLinesFromDatabase());
            if (polys.Any() && polys.Count != pointCollection.Count)
            {
                precMessage = MessageBox.Show(string.Format(
                    "Βρέθηκαν {0} κλειστά πολύγωνα για τα {1} σημείο που επιλέχθηκαν. Θέλετε να σχεδιαστούν;",
                    polys.Count, pointCollection.Count), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question);
            }
            else if (!polys.Any())
            {


                ed.WriteMessage("\n Δεν βρέθηκε κανένα κλειστό πολύγωνο");
                return;
            }
            if (polys.Count == pointCollection.Count || precMessage == DialogResult.Yes)
            {
                //Union geometries                 
                var unionResult = polys.Union();

                //Get valid polygons
                List<IPolygon> result = new List<IPolygon>();

                for (int i = 0; i < unionResult.NumGeometries; i++)
                {
                    var targetPolygon = unionResult.GetGeometryN(i);
                    if (targetPolygon.OgcGeometryType != OgcGeometryType.Polygon) continue;
                    result.Add((IPolygon)targetPolygon);
                }

                result = CleanupOperations.DeleteZeroLengthSegments(result.Cast<IGeometry>()).Where(x => x.OgcGeometryType == OgcGeometryType.Polygon).Cast<IPolygon>().ToList();

                Active.AppendEntities(result.SelectMany(x => Active.LowReverseConverter.GetPolyline(x)), "");
            }
        }

        [Gssoft.Gscad.Runtime.CommandMethod("KTM_ReadFromShapefile")]
        public void ReadFromShapefile()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            ShapefileUtil.ReadFromShapeFile();
        }

        [Gssoft.Gscad.Runtime.CommandMethod("KTM_ReadFromJson")]
        public void ReadFromJson()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            ShapefileUtil.ReadFromJson();

        }

        [Gssoft.Gscad.Runtime.CommandMethod("KTM_CopyDgmPropFinalFromTopoProp")]
        public void CopyDgmPropFinalFromTopoProp()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            HelpingTools help = new HelpingTools();
            // Copies the TOPO_PROP polylines to DGM_PROP_FINAL; the commands below differ only in
            // their source layer, target layer and last argument.
            help.CopyPolylineToNewLayer("TOPO_PROP", "DGM_PROP_FINAL", 4);


        }

        /// <summary>
        /// Copy all elements in geometry typed layer topo_prop in bound_impl layer
        /// </summary>
        [Gssoft.Gscad.Runtime.CommandMethod("KTM_CopyBoundImplFromTopoProp")]
        public void CopyBoundImplFromTopoProp()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            HelpingTools help = new HelpingTools();
            help.CopyPolylineToNewLayer("TOPO_PROP", "BOUND_IMPL", 42);

        }


        /// <summary>
        ///  Copy all elements in geometry typed layer topo_prop in bound_unimpl layer
        /// </summary>
        [Gssoft.Gscad.Runtime.CommandMethod("KTM_CopyBoundUnimplFromTopoProp")]
        public void CopyBoundUnimplFromTopoProp()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            HelpingTools help = new HelpingTools();
            help.CopyPolylineToNewLayer("TOPO_PROP", "BOUND_UNIMPL", 61);
        }


        /// <summary>
        ///  Copy all elements in geometry typed layer DBOUND_FOR in bound_unimpl layer
        /// </summary>
        [Gssoft.Gscad.Runtime.CommandMethod("KTM_CopyBoundUnimplFromDboundFor")]
        public void CopyBoundUnimplFromDboundFor()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            HelpingTools help = new HelpingTools();
            help.CopyPolylineToNewLayer("DBOUND_FOR", "BOUND_UNIMPL", 61);
        }

        /// <summary>
        ///  Copy all elements in geometry typed layer forest_final in topo_prop layer
        /// </summary>
        [Gssoft.Gscad.Runtime.CommandMethod("KTM_TopoPropFromForestFinal")]
        public void CopyTopoPropFromForestFinal()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            HelpingTools help = new HelpingTools();
            help.CopyPolylineToNewLayer("FOREST_FINAL", "TOPO_PROP", 30);

        }

        /// <summary>
        ///  Copy all elements in geometry typed layer dgm_prop_final in forest_final layer
        /// </summary>
        [Gssoft.Gscad.Runtime.CommandMethod("KTM_CopyForestFinalFromDgmPropFinal")]
        public void CopyForestFinalFromDgmPropFinal()
        {

            if (!CheckLicenseAndUpdate())
            {
                return;
            }
            HelpingTools help = new HelpingTools();
            help.CopyPolylineToNewLayer("DGM_PROP_FINAL", "FOREST_FINAL", 14);

        }

        /// <summary>
        /// Create a shapefile by selecting a geometry type
        /// </summary>
        [Gssoft.Gscad.Runtime.CommandMethod("KTM_CreateShapefile")]
        public void CreateShapeFile()
        {
            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            Editor editor = Gssoft.Gscad.ApplicationServices.Core.Application.DocumentManager.MdiActiveDocument.Editor;
            string optionP = "P";
            string optionL = "L";
            string optionPL = "PL";

            string choice;
            // Prompts again until the answer is P, L or PL; a status other than OK also leaves the
            // loop.
            do
            {
                PromptKeywordOptions geomOps = new PromptKeywordOptions("");
                geomOps.Message = "\nΕπιλέξτε γεωμετρία, δώστε P για σημεία, L για γραμμές, PL για πολύγωνα";
                geomOps.Keywords.Add(optionP);
                geomOps.Keywords.Add(optionL);
                geomOps.Keywords.Add(optionPL);
                geomOps.AllowNone = false;
                PromptResult geomResult = Active.Editor.GetKeywords(geomOps);

                choice = geomResult.StringResult.Trim().ToUpper();
                if (geomResult.Status != PromptStatus.OK || (geomResult.Status == PromptStatus.OK && choice == optionP))
                { break; }
            }
            while (choice != optionL && choice != optionPL);
            // An empty choice ends the command before any selection.
            if (String.IsNullOrEmpty(choice))
            {
                return;
            }

            // Filter for the selected geometry type
            TypedValue filLayerOpts;
            // The filter tests the DXF entity type name (group code 0). A comma-separated list
            // matches any of its names, so the PL option also accepts ARC entities.
            if (choice == optionP)
            {
                filLayerOpts = new TypedValue((int)DxfCode.Start, "POINT");
            }

            else if (choice == optionL)
            {
                filLayerOpts = new TypedValue((int)DxfCode.Start, "LINE");
            }
            else if (choice == optionPL)
            {

                filLayerOpts = new TypedValue((int)DxfCode.Start, "LWPOLYLINE,POLYLINE,ARC");


            }
            else//no reachable
            {
                throw new Exception("Choice " + choice + " not accepted.");
            }

            // Create a filter based on the geometry type
            SelectionFilter selFilter = new SelectionFilter(new TypedValue[] { filLayerOpts });

            // Prompt for selection, using that filter
            PromptSelectionResult selection = editor.GetSelection(selFilter);

            if (selection.Status != PromptStatus.OK)
            {
                return;
            }

            var toGeom = new DwgToGeom();
            FeatureDataTable dt = new FeatureDataTable();

            using (Transaction acTrans = Active.Database.TransactionManager.StartTransaction())
            {
                //Then step through the selection set 
                foreach (IGeometry ig in selection.Value.Cast<SelectedObject>()
                        .Select(so => acTrans.GetObject(so.ObjectId, OpenMode.ForRead))
                        .Cast<Entity>().Select(e => toGeom.GetGeometry(e)).ToList())
                {
                    // Each selected entity becomes one geometry and one table row.
                    dt.AddRow(NewShapeFileRow(dt, toGeom, ig));//add the geometry to the shape file
                }


                // Nothing is written when the selection produced no rows.
                if (dt.Rows.Count == 0) { return; }
                SaveFileDialog saveFileDialog = new SaveFileDialog
                {
                    Filter = "shape files|*.shp",
                    Title = "Επιλέξτε το όνομα αρχείου",
                    AddExtension = true
                };
                if (saveFileDialog.ShowDialog() != DialogResult.OK) return;

                // Any writer exception is reported as one generic message.
                try
                {
                    ShapefileWriter.WriteShapeFile(dt, saveFileDialog.FileName);
                    MessageBox.Show(@"H δημιουργία του αρχείου πραγματοποιήθηκε επιτυχώς.", "Success");
                }
                catch (Exception)
                {
                    MessageBox.Show("Σφάλμα κατά την δημιουργία του αρχείου.", "Alert", MessageBoxButtons.OK, MessageBoxIcon.Error);
                }
                acTrans.Commit();
            }

        }

        /// <summary>
        /// A row of KTM_CreateShapefile's table: a closed curve as a polygon, anything else as it is
        /// </summary>
        internal static FeatureDataRow NewShapeFileRow(FeatureDataTable dt, DwgToGeom toGeom, IGeometry ig)
        {
            FeatureDataRow dr = dt.NewRow();


            // A non-point geometry whose first and last coordinates compare equal becomes a
            // polygon over the same coordinates; points and open lines are stored as read.
            if (ig.OgcGeometryType != OgcGeometryType.Point && ig.Coordinates[0] == ig.Coordinates[ig.Coordinates.Count() - 1]) //check if it is polygon
            {
                dr.Geometry = toGeom.GeometryFactory.CreatePolygon(ig.Coordinates);
            }
            else dr.Geometry = ig;
            return dr;
        }


        /// <summary>
        /// Open the PDF manual of the plugin
        /// </summary>
        [Gssoft.Gscad.Runtime.CommandMethod("KTM_OpenManual")]
        public void OpenManual()
        {

            if (!CheckLicenseAndUpdate())
            {
                return;
            }


            var manualFileName = "KtimaDGM.pdf";

            // The manual is looked up in a Help folder one level above the folder of the plugin
            // assembly.
            string manualPath = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location), @"..\", "Help", manualFileName);
            if (System.IO.File.Exists(manualPath))
            {
                // On Unix the backslashes become slashes and the path is quoted before it is
                // handed to xdg-open.
                if (Environment.OSVersion.Platform == PlatformID.Unix)
                    Process.Start("xdg-open", "\"" + manualPath.Replace('\\', '/') + "\"");// Mono hands no document to the desktop's viewer itself
                else
                    Process.Start(manualPath);

            }
            else
            {
                MessageBox.Show("Το αρχείο δεν βρήθηκε", manualFileName, MessageBoxButtons.OK, MessageBoxIcon.Information);
            }

        }

        /// <summary>
        /// This method changes the starting vertex and the orientation of a closed polyline
        /// </summary>
        [Gssoft.Gscad.Runtime.CommandMethod("KTM_ChangeOrigin")]
        public void ChangeOrigin()
        {

            if (!CheckLicenseAndUpdate())
            {
                return;
            }

            Editor ed = Active.Editor;
            Database db = Active.Database;


            PromptEntityOptions entityOpts = new PromptEntityOptions(
                   "\nΕπιλέξτε μια Polyline : ");
            entityOpts.SetRejectMessage("\nΗ οντότητα που επιλέξατε δεν είναι Polyline");
            entityOpts.AddAllowedClass(typeof(Polyline), true);

            PromptEntityResult entity = ed.GetEntity(entityOpts);
            if (entity.Status == PromptStatus.OK)
            {
                //Check if the polyline is a closed one. If not return
                using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
                {
                    // Open polylines are rejected before the user is asked for a point.
                    if (!((Polyline)entity.ObjectId.GetObject(OpenMode.ForRead)).Closed)
                    {
                        Active.Editor.WriteMessage("\nΗ polyline δεν είναι κλειστή");
                        tr.Commit();
                        return;
                    }

                    tr.Commit();
                }

                PromptPointResult point = ed.GetPoint("\nΕπιλέξτε το σημείο εκκίνησης της Polyline : ");
                if (point.Status == PromptStatus.OK)
                {
                    //prompt for orientation of polyline cw or ccw
                    PromptKeywordOptions orientationOption = new PromptKeywordOptions("");
                    // The saved orientation is the prompt's default; Enter (None) keeps it, and
                    // only OK replaces it.
                    var selectedOrientation = Settings.Default.PolylineOrientation;
                    orientationOption.Message = string.Format("\nΕίσαγετε την διεύθυνση φοράς της Polyline : ");
                    orientationOption.Keywords.Add("cW");
                    orientationOption.Keywords.Add("Ccw");
                    orientationOption.Keywords.Default = selectedOrientation;
                    orientationOption.AllowNone = true;
                    PromptResult orientation = Active.Editor.GetKeywords(orientationOption);
                    if (orientation.Status == PromptStatus.OK) { selectedOrientation = orientation.StringResult; }

                    if (orientation.Status == PromptStatus.OK || orientation.Status == PromptStatus.None)
                    {


                        using (Transaction tr = db.TransactionManager.StartTransaction())
                        {
                            Gssoft.Gscad.DatabaseServices.Polyline poly = tr.GetObject(entity.ObjectId, OpenMode.ForWrite) as Polyline;
                            Gssoft.Gscad.DatabaseServices.Entity newPoly = null;

                            // The new polyline is built only when the start and end points
                            // coincide.
                            if (poly.StartPoint == poly.EndPoint)
                            {
                                newPoly = PolylineWithNewOrigin(poly, point.Value, selectedOrientation);
                            }

                            Settings.Default.PolylineOrientation = selectedOrientation;
                            Settings.Default.Save();

                            // The new polyline takes the old one's properties, then the old one is
                            // erased and the new one appended, all in the same transaction.
                            Active.MatchProperties(poly, newPoly);
                            poly.Erase(true);
                            Active.AppendEntity(newPoly);
                            tr.Commit();
                        }
                    }




                }
            }

        }

        /// <summary>
        /// The closed polyline rebuilt to start at the vertex picked at the point, in the orientation "cW" or "Ccw"
        /// </summary>
        internal Entity PolylineWithNewOrigin(Polyline poly, Point3d point, string selectedOrientation)
        {
            IGeometry linearRing = Active.LowConverter.GetGeometry(poly);
            var ring = Active.LowGeometryFactory.CreateLinearRing(linearRing.Coordinates);
            var newPoint = new Coordinate(point.X, point.Y);
            newPoint = Active.LowGeometryFactory.CreatePoint(newPoint).Coordinate;


            // Any value other than exactly "Ccw" gives clockwise orientation.
            CleanupOperations.Orientation requestedOrientation = CleanupOperations.Orientation.CW;
            if (selectedOrientation == "Ccw")
            {
                requestedOrientation = CleanupOperations.Orientation.CCW;
            }
            // The ring, the picked coordinate and toler go to CleanupOperations.ChangeOrigin, and
            // the ring it returns becomes a new polyline entity.
            var newLinearRing = CleanupOperations.ChangeOrigin(ring, newPoint, toler, requestedOrientation);
            //Create new polyline from linearRing
            return Active.LowReverseConverter.GetEntity("AcDbPolyline", newLinearRing);
        }


        #endregion getkaek

        #region pdf

        /// <summary>
        /// This method calculates the area tolerance of a closed polyline for a given scale
        /// </summary>
        [Gssoft.Gscad.Runtime.CommandMethod("KTM_CalcAreaError")]
        public void CalcAreaError()
        {

            if (!CheckLicenseAndUpdate())
            {
                return;
            }
            PromptEntityOptions popts = new PromptEntityOptions(
                                    "\n Επιλέξτε την κλειστή polyline για τον υπολογισμό της ανοχής");
            popts.SetRejectMessage("Το αντικείμενο πρέπει να είναι κλειστή Polyline");
            popts.AddAllowedClass(typeof(Gssoft.Gscad.DatabaseServices.Polyline), true);
            PromptEntityResult per = Active.Editor.GetEntity(popts);
            if (per.Status == PromptStatus.OK)
            {
                using (Transaction tr = Active.Database.TransactionManager.StartTransaction())
                {
                    Gssoft.Gscad.DatabaseServices.Polyline selectedPolyline = (Gssoft.Gscad.DatabaseServices.Polyline)per.ObjectId.GetObject(OpenMode.ForRead);
                    // Only closed polylines are measured; an open one gets a message and the
                    // transaction still commits.
                    if (!selectedPolyline.Closed) { Active.Editor.WriteMessage("\n Η polyline δεν είναι κλειστή"); }
                    else
                    {
                        double length = selectedPolyline.Length;
                        double area = selectedPolyline.Area;
                        double scale = Settings.Default.AreaErrorScale;
                        // The scale denominator must be an integer from 1000 to 5000; Enter keeps
                        // the saved one.
                        PromptIntegerOptions iopts = new PromptIntegerOptions(
                             string.Format("\n Πληκτρολογήστε τον παρονόμαστη της κλίμακας <{0}>:", scale));
                        iopts.AllowNone = true;
                        iopts.LowerLimit = 1000;
                        iopts.UpperLimit = 5000;
                        PromptIntegerResult pir = Active.Editor.GetInteger(iopts);
                        if (pir.Status == PromptStatus.OK) { scale = pir.Value; }
                        if (pir.Status == PromptStatus.OK || pir.Status == PromptStatus.None)
                        {
                            var errValue = AreaError(area, length, scale);
                            Active.Editor.WriteMessage(string.Format("\n Η ανοχή στο εμβαδό του πολυγώνου για κλίμακα {0} είναι {1}",
                                scale, errValue.ToString("N2")));
                        }

                        // The scale is saved even when the prompt was cancelled, in which case the
                        // previous value is written back.
                        Settings.Default.AreaErrorScale = scale;
                        Settings.Default.Save();
                    }

                    tr.Commit();
                }
            }
        }

        /// <summary>
        /// The area tolerance of a closed polyline of that area and length at the scale 1:scale
        /// </summary>
        internal static double AreaError(double area, double length, double scale)
        {
            // Per-scale term a = scale / 2000, so 1000 gives 0.5 and 2000 gives 1.0. The only
            // exception is exactly 5000, which gives 2.0 instead of 2.5.
            double anoxiTemp = (scale == 5000 ? 2.0 : (scale / 2000.0));

            // Since (√A + 2a)² − A equals 4a√A + 4a², the result is L·(a + a²/√A), capped at a
            // tenth of the area. Example with A = 10000, L = 400 and scale 1000 (a = 0.5): 101² −
            // 10000 = 201, and 201·400/400 = 201, below the cap of 1000. A = 400, L = 80 at the
            // same scale gives 41, which is capped to 40.
            return Math.Min((Math.Pow(Math.Sqrt(area) + 2 * anoxiTemp, 2) - area) * length / (4 * Math.Sqrt(area)),
                (0.1) * area);
        }

        #endregion pdf

        #region CommandsNotUsableFromTheUI

        /// <summary>
        /// This command loads the cuix file containing the custom ribbon and menu of the plugin to the CAD installation.
        /// Used in case the postbuild command did not load the cuix or in case the user unloads the cuix
        /// </summary>
        [CommandMethod("KTMLOADMENU")]
        public void KTMLOADMENU()
        {
            var menuFileName = "KtimaDGM.cuix";
            // The menu file is looked up in a cui folder one level above the assembly's folder,
            // and an empty CAD type string is passed to the installer.
            var menuPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location), @"..\\", @"cui", menuFileName);
            var cadType = "";
            new ElmeRo.CadMenuInstaller(typeof(Application), "KtimaDGM", new FileInfo(menuPath), cadType).InstallMenus();
        }

        [CommandMethod("KTM_ShowLicense")]
        public void KtShowLicense()
        {
            // Shows the license details and stores the reported VAT id and serial number in the
            // settings, as CreateLockerAndUnlock also does.
            var loccker = Sydevex.LiveLockerClient.AppCode.Locker.CreateLocker();
            string vat = loccker.Info.VatId;
            string sn = loccker.Info.Sn;
            loccker.ShowLicenseInformation();
            Settings.Default.lckVatId = vat;
            Settings.Default.lckSN = sn;
            Settings.Default.Save();
        }

        List<Obdevik> GeotemsForDasika(frmParameters f, List<Obdevik> Geotems)
        {
            List<Obdevik> allDasikaGeotems = null;
            // Builds the parcels from the two files and encodings chosen in the form, against the
            // TOPO_PROP parcels of the dwgtype field. A null result returns the given list
            // unchanged.
            allDasikaGeotems = Dasika.DasikaList(toler, f.DasikaFileKyrosh, f.ReturnEncodingKyr, f.DasikaFileAnarthsh, f.ReturnEncodingAna, dwgtype.GeotemsTopoProp, f.DasikaAreaTolerance);
            if (allDasikaGeotems == null)
            {
                return Geotems;
            }
            Active.CreateLayer("DASIKA", null, LineWeight.ByLineWeightDefault);

            // Each parcel gets a label with its Code at an interior point and its outline on
            // DASIKA. When IsDasiko is true, the outline goes to CreateHatch with ANSI31 at the
            // form's scale instead of being appended here.
            foreach (var dasiko in allDasikaGeotems)
            {

                var castDasiko = (Dasika.DasikoObdevik)dasiko;


                DBText newText = new DBText();

                newText.Position = Active.LowReverseConverter.GetPoint3d(dasiko.Poly.InteriorPoint);

                newText.TextString = dasiko.Code;
                newText.Layer = "DASIKA";
                newText.Height = f.ReturnBlTxtHeight;
                Active.AppendEntity(newText);

                var polylines = Active.LowReverseConverter.GetEntities(dasiko.Poly).Cast<Polyline>().ToList();
                polylines.ForEach(x => x.Layer = "DASIKA");
                if (castDasiko.IsDasiko.HasValue && castDasiko.IsDasiko.Value)
                {
                    Active.CreateHatch("DASIKA", "ANSI31", f.ReturnScale, polylines);
                    continue;
                }
                Active.AppendEntities(polylines, "DASIKA");
                //end of drawing
            }
            // The parcels are added to the given list, which is changed in place and returned.
            // They are ordered by the first character of Code, then by the last entry of Codes.
            Geotems.AddRange(allDasikaGeotems.OrderBy(x => x.Code.FirstOrDefault()).ThenBy(x => x.Codes.LastOrDefault()).ToList());
            return Geotems;
        }

        List<Obdevik> geotemsLstForAllTypes(List<Obdevik> GeotemsWithSelectedPstDgm, frmParameters f)
        {
            // Adds each layer group the form selected, in this fixed order; for PST and DGM, only
            // the parcels picked in the form are added. The input list is changed in place.
            if (f.returnTopoProp)
            {
                GeotemsWithSelectedPstDgm.AddRange(dwgtype.GeotemsTopoProp);
            }
            if (f.returnTopoPropNew)
            {
                GeotemsWithSelectedPstDgm.AddRange(dwgtype.GeotemsTopoPropNew);
            }
            if (f.returnBld)
            {
                GeotemsWithSelectedPstDgm.AddRange(dwgtype.GeotemsBld);
            }
            if (f.returnPst)
            {
                GeotemsWithSelectedPstDgm.AddRange(f.ReturnSelectedPst);
            }
            if (f.returnVst)
            {
                GeotemsWithSelectedPstDgm.AddRange(dwgtype.GeotemsVst);
            }
            if (f.returnEas)
            {
                GeotemsWithSelectedPstDgm.AddRange(dwgtype.GeotemsEas);
            }
            if (f.returnDgm)
            {
                GeotemsWithSelectedPstDgm.AddRange(f.ReturnSelectedDgm);
            }
            if (f.returnEasFinal)
            {
                GeotemsWithSelectedPstDgm.AddRange(dwgtype.GeotemsEasFinal);
            }
            if (f.returnVstFinal)
            {
                GeotemsWithSelectedPstDgm.AddRange(dwgtype.GeotemsVstFinal);
            }
            if (f.returnLineXmVst)
            {
                GeotemsWithSelectedPstDgm.AddRange(dwgtype.GeotemsLineXmVst);
            }

            //system prop AREA_D AREA_A
            GeotemsWithSelectedPstDgm = geotemsLstWithAreas(GeotemsWithSelectedPstDgm, f, f.TopoType);

            // LINE_XM parcels are always added last, whatever the form selected.
            GeotemsWithSelectedPstDgm.AddRange(dwgtype.GeotemsLineXm);

            return GeotemsWithSelectedPstDgm;
        }



        List<Obdevik> geotemsLstWithAreas(List<Obdevik> GeotemsWithSelectedPstDgm, frmParameters f, TopoTypeEnum topoType)
        {
            // For dgmDiorthosi all area parcels are added, whatever the form's area flags say, in
            // four groups: long AREA_A codes, long AREA_D codes, then short AREA_A and short
            // AREA_D codes. Codes longer than 6 characters sort by the number from index 7,
            // shorter ones by the number from index 1, so X12 sorts as 12. Those characters must
            // be digits, or Convert.ToInt32 throws.
            if (topoType == TopoTypeEnum.dgmDiorthosi)
            {
                GeotemsWithSelectedPstDgm.AddRange(dwgtype.GeotemsAreaA.Where(x => x.Code.Length > 6).OrderBy(x => Convert.ToInt32(x.Code.Substring(7, x.Code.Length - 7))).ToList());
                GeotemsWithSelectedPstDgm.AddRange(dwgtype.GeotemsAreaD.Where(x => x.Code.Length > 6).OrderBy(x => Convert.ToInt32(x.Code.Substring(7, x.Code.Length - 7))).ToList());
                GeotemsWithSelectedPstDgm.AddRange(dwgtype.GeotemsAreaA.Where(x => x.Code.Length < 7).OrderBy(x => Convert.ToInt32(x.Code.Substring(1, x.Code.Length - 1))).ToList());
                GeotemsWithSelectedPstDgm.AddRange(dwgtype.GeotemsAreaD.Where(x => x.Code.Length < 7).OrderBy(x => Convert.ToInt32(x.Code.Substring(1, x.Code.Length - 1))).ToList());
            }
            else if (topoType == TopoTypeEnum.dgmDASika)
            {
                // For dgmDASika the form's flags choose which area layers are added, in their
                // existing order; other diagram types add no areas.
                if (f.returnAreaA) { GeotemsWithSelectedPstDgm.AddRange(dwgtype.GeotemsAreaA); }
                if (f.returnAreaD) { GeotemsWithSelectedPstDgm.AddRange(dwgtype.GeotemsAreaD); }
            }
            return GeotemsWithSelectedPstDgm;
        }

        private static NetTopologySuite.Geometries.Polygon GetPolygon(Polyline pl)
        {
            Coordinate[] coords = Active.LowConverter.GetGeometry(pl).Coordinates;
            // Drops the last coordinate when it equals the one before it, so A,B,C,A,A becomes
            // A,B,C,A; the LinearRing needs its coordinates to end where they start.
            if (coords.Last().Equals2D(coords.Skip(coords.Length - 2).FirstOrDefault()))
            {
                coords = coords.Take(coords.Length - 1).ToArray();
            }
            return new NetTopologySuite.Geometries.Polygon(new NetTopologySuite.Geometries.LinearRing(coords));
        }

        public static List<KthmClass> GetKthmClasses()
        {
            // Reads the layer catalogue from the embedded KthmLayerProps text, one KthmClass per
            // line. Lines starting with / are skipped, and every other line, empty ones included,
            // goes to KthmClass.FromString. Callers catch KthmClass.InvalidPolygonException around
            // this call.
            System.IO.StringReader reader = new StringReader(Resources.KthmLayerProps);
            List<KthmClass> lst = new List<KthmClass>();

            while (true)
            {
                string line = reader.ReadLine();

                // If we're at the end of the file, exit the loop.
                if (line == null)
                {
                    break;
                }

                //ignore comment
                if (line.StartsWith("/")) { continue; }

                //Init kthm class
                KthmClass kthmClass = KthmClass.FromString(line);
                lst.Add(kthmClass);

            }

            return lst;
        }

        /// <summary>
        /// Returns error number
        /// </summary>
        public int CheckErrorPhase2(List<KthmClass> lst, TopoTypeEnum topoType, bool IsAtKtima,
            string tolerType, List<string> excludedmessages = null)
        {
            // Replaces the dwgtype field on every call, so later steps see the drawing as it was
            // at this check.
            dwgtype = new DwgType(topoType, lst);
            List<Error> Messages = CheckErrors(dwgtype, IsAtKtima, tolerType, toler, excludedmessages);
            if (Messages.Any())
            {
                // Only one error window is kept: a visible earlier one is closed before the new
                // modeless one opens.
                if (formMessages != null && formMessages.Visible)
                    formMessages.Close();
                formMessages = new frmMessages(Messages, lst, topoType, IsAtKtima, tolerType, excludedmessages);
                Application.ShowModelessDialog(formMessages);
            }
            // The count is taken after exclusions, so 0 means nothing that the caller cares about
            // failed.
            return Messages.Count;
        }

        /// <summary>
        /// The errors of the diagram at the tolerance (Automatic: at each of tolerValues, without repeats), less the excluded ones.
        /// </summary>
        internal static List<Error> CheckErrors(DwgType dwgtype, bool IsAtKtima, string tolerType, double toler,
            List<string> excludedmessages)
        {
            List<Error> Messages = new List<Error>();

            //using automatic tolerance increasing until successfull check
            if (tolerType == "Automatic")
            {
                // Automatic ignores the toler argument and checks at each of the three fixed
                // tolerances, keeping each error once as judged by ErrorEqualityComparer; an error
                // found at all three appears once.
                for (int i = 0; i < tolerValues.Length; i++)
                {
                    List<Error> errors = dwgtype.Check(IsAtKtima, tolerValues[i]);

                    ErrorEqualityComparer ec = new ErrorEqualityComparer();
                    foreach (Error mssg in errors)
                    {
                        if (!Messages.Any(x => ec.Equals(x, mssg)))
                        {
                            Messages.Add(mssg);
                        }
                    }
                }
            }
            else
            {
                Messages = dwgtype.Check(IsAtKtima, toler);

            }

            if (excludedmessages != null)
            {
                // An error is dropped when any excluded string begins with its message.
                Messages = Messages.Where(x => !excludedmessages.Any(y =>
                {

                    return y.StartsWith(x.Message);
                })).ToList();
            }
            return Messages;
        }


        internal static int CheckErrorPhase1(List<KthmClass> lst)
        {
            var errorLayerCount = 0;
            foreach (KthmClass kthmClass in lst)
            {
                // A class that is not OK counts as one error and has its layers written to the
                // command line. The exceptions are classes whose layers include both
                // DGM_PROP_FINAL and PST_KAEK, and classes whose layers include AREA_A-labels or
                // AREA_D-labels.
                if (kthmClass.IsOk == false)
                {
                    if ((!kthmClass.Layers.Contains("DGM_PROP_FINAL")) || !(kthmClass.Layers.Contains("PST_KAEK")))
                    {
                        if ((!kthmClass.Layers.Contains("AREA_A-labels")) && (!kthmClass.Layers.Contains("AREA_D-labels")))
                        {
                            Active.Editor.WriteMessage("\n {0} : Παρουσιάστηκαν σφάλματα", string.Join(",", kthmClass.Layers));
                            errorLayerCount++;
                        }


                    }

                }



            }

            // The result counts failing classes, not individual errors.
            return errorLayerCount;
        }


        private bool CreateLockerAndUnlock()
        {
            var loccker = Sydevex.LiveLockerClient.AppCode.Locker.CreateLocker();
            // Because of &&, UnlockVersion is called only when UnlockApplication succeeds; the VAT
            // id and serial are saved either way.
            bool unlocked = loccker.UnlockApplication() && Sydevex.LiveLockerClient.AppCode.Locker.UnlockVersion();
            //save vatId and sn to settings
            Settings.Default.lckVatId = loccker.Info.VatId;
            Settings.Default.lckSN = loccker.Info.Sn;
            Settings.Default.Save();
            return unlocked;

        }

        static bool _hasBeenUpdated = false;

        private bool CheckLicenseAndUpdate()
        {
            // Each command's thread gets Greek culture but with a point as decimal separator and a
            // comma as group separator, so 1234.5 formats as 1,234.50 with N2.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("el-GR", false);
            Thread.CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator = ".";
            Thread.CurrentThread.CurrentCulture.NumberFormat.NumberGroupSeparator = ",";

            // Carries earlier settings over once when MustUpgrade is set, then clears the flag so
            // later calls skip this step.
            if (Settings.Default.MustUpgrade)
            {
                Settings.Default.Upgrade();
                Settings.Default.MustUpgrade = false;
                Settings.Default.Save();
            }
            bool hasBeenUnlocked = CreateLockerAndUnlock();//doont merge it with if()

            // The silent update check runs at most once per process, on the first command, and it
            // runs whether or not the license unlocked.
            if (!_hasBeenUpdated)
            {
                var divisionName = "ktimadgm";
                var appYear = "2025";
                var cadApplication = "gstarcad";
                var path = $"{divisionName}/{appYear}/{cadApplication}";

                _updater.SetUpdateXmlFolder(path).SetupAssembly(Assembly.GetExecutingAssembly());
                _updater.CheckAndUpdateSilent();
                _hasBeenUpdated = true;
            }

            return hasBeenUnlocked;
        }

        internal static List<ILineString> CleanUpGivenToBaseLayer(double precValue, string givenLayer, string BaseLayer)
        {
            List<ILineString> IlgivenLayer;
            // The base layer lines are only read and serve as the reference to node against; the
            // given layer is first snapped and noded on its own.
            var baseLines = HelpingTools.ReadLineGeometry(BaseLayer).Select(x => (ILineString)x).ToList();
            //Find problematics
            IlgivenLayer = CleanUpSingleLayer(precValue, givenLayer);
            // Returns null for an empty given layer, in which case nothing is erased.
            if (IlgivenLayer == null || IlgivenLayer.Count == 0) { return null; }
            IlgivenLayer = CleanupOperations.NodeLines(baseLines.Cast<IGeometry>().ToList(), IlgivenLayer.Cast<IGeometry>().ToList(), precValue);
            //and delete them
            var givenIdList = HelpingTools.GetEntities(givenLayer);

            //erase data
            using (Transaction tr2 = Active.Database.TransactionManager.StartTransaction())
            {
                // EraseAllLinesInList opens each id through the transaction started here; the
                // cleaned lines are returned for the caller to append.
                EraseAllLinesInList(givenIdList);
                tr2.Commit();
            }
            return IlgivenLayer;
        }

        /// <summary>
        /// Return valid cleaned
        /// </summary>
        /// <param name="precValue"></param>
        /// <param name="givenLayer"></param>
        /// <returns></returns>
        private static List<ILineString> CleanUpSingleLayer(double precValue, string givenLayer)
        {
            List<ILineString> lsList;
            List<IGeometry> ilst1 = HelpingTools.ReadLineGeometry(givenLayer);

            //validate cleanup selection
            if (ilst1.Count() == 0) { return null; }
            // Three passes: snap vertices within precValue, node the lines against themselves,
            // then drop zero-length segments and keep only LineString results.
            lsList = (CleanupOperations.Snap(ilst1.Select(x => (ILineString)x).ToList(), precValue));
            lsList = (CleanupOperations.NodeLines(lsList.Cast<IGeometry>().ToList(), lsList.Cast<IGeometry>().ToList(), precValue));
            lsList = CleanupOperations.DeleteZeroLengthSegments(lsList.Cast<IGeometry>()).Where(x => x.OgcGeometryType == OgcGeometryType.LineString).Cast<ILineString>().ToList();
            return lsList;
        }

        internal static void AppendAllDistinctsPolylinesInLst(List<ILineString> ll1)
        {
            //append result
            if (ll1 == null || ll1.Count() == 0) { return; }
            //merge distinct by iLineString equality
            foreach (ILineString item in ll1.Distinct())
            {
                // Distinct removes repeated lines. Each remaining line needs a UserData whose text
                // is the target layer name.
                Polyline pl = Active.LowReverseConverter.GetPolyline(item);
                pl.Layer = item.UserData.ToString();
                Active.AppendEntity(pl);
            }
        }


        /// <summary>
        /// Snaps and nodes the lines of two layers with each other
        /// </summary>
        /// <param name="precValue"></param>
        internal static void CleanUpBetweenTwoLayers(double precValue, out List<ILineString> ll1,
            string layerName1, out List<ILineString> ll2, string layerName2)
        {
            //layer1
            List<ILineString> ilstLst1 = HelpingTools.ReadLineGeometry(layerName1).Select(x => (ILineString)x).ToList();
            ll1 = CleanupOperations.Snap(ilstLst1, precValue);
            ll1 = (CleanupOperations.NodeLines(ll1.Cast<IGeometry>().ToList(), ll1.Cast<IGeometry>().ToList(), precValue));
            ll1 = CleanupOperations.DeleteZeroLengthSegments(ll1.Cast<IGeometry>()).Where(x => x.OgcGeometryType == OgcGeometryType.LineString).Cast<ILineString>().ToList();
            //layer2
            List<ILineString> ilstLst2 = HelpingTools.ReadLineGeometry(layerName2).Select(x => (ILineString)x).ToList();
            ll2 = CleanupOperations.Snap(ilstLst2, precValue);
            ll2 = (CleanupOperations.NodeLines(ll2.Cast<IGeometry>().ToList(), ll2.Cast<IGeometry>().ToList(), precValue));
            // Both layers get the same snap, self-node and zero-length passes. After that, the
            // second layer is also noded against the first, but the first is not noded against the
            // second.
            ll2 = CleanupOperations.DeleteZeroLengthSegments(ll2.Cast<IGeometry>()).Where(x => x.OgcGeometryType == OgcGeometryType.LineString).Cast<ILineString>().ToList();
            //reprocess to fix error
            ll2 = (CleanupOperations.NodeLines(ll1.Cast<IGeometry>().ToList(), ll2.Cast<IGeometry>().ToList(), precValue));
            //and delete them
            var ObjToDelList = HelpingTools.GetEntities(layerName1);
            var ObjToDelLis2 = HelpingTools.GetEntities(layerName2);
            //erase data
            using (Transaction tr2 = Active.Database.TransactionManager.StartTransaction())
            {
                // Both source layers are erased only after both lists are built; the caller
                // appends the lists afterwards.
                EraseAllLinesInList(ObjToDelList);
                EraseAllLinesInList(ObjToDelLis2);
                tr2.Commit();
            }

        }

        internal static void CleanUpBoundImplUnimpl(double precValue)
        {
            // BOUND_IMPL and BOUND_UNIMPL are snapped together as one set, without noding. Both
            // layers are then erased and the snapped lines appended in the same transaction, each
            // to its UserData layer.
            var delboundImplUnimpl = HelpingTools.ReadLineGeometry("BOUND_IMPL");
            delboundImplUnimpl.AddRange(HelpingTools.ReadLineGeometry("BOUND_UNIMPL"));
            List<ILineString> ilstLst1 = CleanupOperations.Snap(
                        delboundImplUnimpl.Select(x => (ILineString)x).ToList(), precValue);
            //and delete them
            var delboundImplUnimplIds = HelpingTools.GetEntities("BOUND_IMPL");
            delboundImplUnimplIds.AddRange(HelpingTools.GetEntities("BOUND_UNIMPL"));
            //erase data
            using (Transaction tr2 = Active.Database.TransactionManager.StartTransaction())
            {
                EraseAllLinesInList(delboundImplUnimplIds);

                AppendAllDistinctsPolylinesInLst(ilstLst1);
                tr2.Commit();
            }
        }

        private static void EraseAllLinesInList(List<ObjectId> ids)
        {
            foreach (var item in ids)
            {
                // ObjectId.GetObject works through the top transaction, so the caller must have
                // started one.
                var value = item.GetObject(OpenMode.ForWrite);
                value.Erase(true);
            }
        }

        private static (double, string) ToleranceInsertion()
        {
            double toler = Settings.Default.ToleranceValue;
            string tolerType = Settings.Default.TolerType;



            // Returns the pair (value, type). A value of -99 means the user escaped, and every
            // caller stops on a value of zero or less.
            PromptKeywordOptions setTler = new PromptKeywordOptions("");
            setTler.Message = string.Format("\nΕπιθυμείτε να εισάγετε χειροκίνητα την τιμή της ανοχής για τον Έλεγχο Σφαλμάτων ή να γίνει αυτόματα; <{0}> : ", tolerType);
            setTler.Keywords.Add("Manual");
            setTler.Keywords.Add("Automatic");
            setTler.AllowNone = true;
            PromptResult tlerResult = Active.Editor.GetKeywords(setTler);

            if (tlerResult.Status == PromptStatus.OK || tlerResult.Status == PromptStatus.None)
            {
                if (tlerResult.Status == PromptStatus.OK) { tolerType = tlerResult.StringResult.ToString(); }
                Settings.Default.TolerType = tolerType; Settings.Default.Save();
                // Only Manual asks for a number; Automatic returns the saved value unchanged,
                // since CheckErrors then uses its own list of tolerances.
                if (tolerType == "Manual")
                {
                    PromptDoubleOptions tolerNumeric = new PromptDoubleOptions(string.Format(
                        "\n Επιλέξτε την τιμή της ανοχής για τον Έλεγχο Σφαλμάτων <{0}>",
                        Settings.Default.ToleranceValue.ToString("N8")));
                    tolerNumeric.AllowNegative = false; tolerNumeric.AllowNone = true; tolerNumeric.AllowZero = false;
                    PromptDoubleResult tler_res = Active.Editor.GetDouble(tolerNumeric);
                    if (tler_res.Status == PromptStatus.OK) { toler = tler_res.Value; }
                    // A new or kept value is saved and handed to ToleranceValueLib; Escape at this
                    // prompt gives -99.
                    if (tler_res.Status == PromptStatus.OK || tler_res.Status == PromptStatus.None)
                    {


                        Settings.Default.ToleranceValue = toler;//record custom tolerance value
                        Settings.Default.Save();
                        new ToleranceValueLib() { toleranceValue = toler }.copyValueToSettings();

                    }
                    else toler = -99;//escape key

                }
            }
            else
            { toler = -99; }//escape key

            //save user preference
            Settings.Default.TolerType = tolerType;
            Settings.Default.Save();
            return (toler, tolerType);
        }


        //command utils
        /// <summary>
        ///  Builds the results for the polygons that meet the search area
        /// </summary>
        /// <param name="topo"></param>
        /// <param name="centroids"></param>
        /// <param name="polyGeom"></param>
        private List<GmlReader.Result> FillResultsLst(PolygonTopology topo, List<IPoint> centroids, IGeometry polyGeom)
        {
            var resultFilled = new List<GmlReader.Result>();
            foreach (var poly in topo.ValidPolygons)
            {
                // A polygon is kept when it meets the search geometry in any of these ways. Its
                // data comes from the first centroid found inside it, and a polygon with no
                // centroid inside is skipped here.
                if(poly.Intersects(polyGeom) || poly.Within(polyGeom) || poly.Touches(polyGeom) || polyGeom.Contains(poly))
                {
                    var centr = centroids.FirstOrDefault(x => poly.Contains(x));
                    if (centr != null)
                    {
                        GmlReader.Result result = (GmlReader.Result)centr.UserData;

                        // The new Result takes the cleaned polygon with the original Date,
                        // IsError, Kaek and text position.
                        resultFilled.Add(new GmlReader.Result()
                        {
                            Polygon = poly,
                            Date = result.Date,
                            IsError = result.IsError,
                            Kaek = result.Kaek,
                            TxtPosition = result.TxtPosition
                        });
                    }
                    }
               
            }

            // Holes are added only when at least one parcel matched. Each hole takes the first
            // result's date and error flag, the label ΤΡΥΠΑ and a text position at an interior
            // point, and holes are not tested against the search geometry.
            if (resultFilled.Count != 0)
            {
                var firstDate = resultFilled.First();

                foreach (var polyMissingCentroid in topo.PolygonsMissingCentroid)
                {
                    resultFilled.Add(new GmlReader.Result()
                    {
                        Polygon = polyMissingCentroid,
                        Date = firstDate.Date,
                        IsError = firstDate.IsError,
                        Kaek = "ΤΡΥΠΑ",
                        TxtPosition = HelpingTools.ToPoint3d(polyMissingCentroid.InteriorPoint.Coordinate)
                    });
                }
            }
            return resultFilled;
        }
        #endregion
    }

}
