namespace AltaTix.Resources {
    using System;
    
    
    [global::System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "18.0.0.0")]
    [global::System.Diagnostics.DebuggerNonUserCodeAttribute()]
    public class App {
        
        private static global::System.Resources.ResourceManager resourceMan;
        
        private static global::System.Globalization.CultureInfo resourceCulture;
        
        [global::System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        internal App() {
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Resources.ResourceManager ResourceManager {
            get {
                if (object.ReferenceEquals(resourceMan, null)) {
                    global::System.Resources.ResourceManager temp = new global::System.Resources.ResourceManager("AltaTix.Resources.App", typeof(App).Assembly);
                    resourceMan = temp;
                }
                return resourceMan;
            }
        }
        
        [global::System.ComponentModel.EditorBrowsableAttribute(global::System.ComponentModel.EditorBrowsableState.Advanced)]
        public static global::System.Globalization.CultureInfo Culture {
            get {
                return resourceCulture;
            }
            set {
                resourceCulture = value;
            }
        }
        
        public static string About_About {
            get {
                return ResourceManager.GetString("About.About", resourceCulture);
            }
        }
        
        public static string About_Copyright {
            get {
                return ResourceManager.GetString("About.Copyright", resourceCulture);
            }
        }
        
        public static string Adjust_Acquire {
            get {
                return ResourceManager.GetString("Adjust.Acquire", resourceCulture);
            }
        }
        
        public static string Adjust_Acquired {
            get {
                return ResourceManager.GetString("Adjust.Acquired", resourceCulture);
            }
        }
        
        public static string Adjust_AcquiredInfo {
            get {
                return ResourceManager.GetString("Adjust.AcquiredInfo", resourceCulture);
            }
        }
        
        public static string Adjust_AcquiredPoints {
            get {
                return ResourceManager.GetString("Adjust.AcquiredPoints", resourceCulture);
            }
        }
        
        public static string Adjust_AcquireError {
            get {
                return ResourceManager.GetString("Adjust.AcquireError", resourceCulture);
            }
        }
        
        public static string Adjust_AcquireRefValue {
            get {
                return ResourceManager.GetString("Adjust.AcquireRefValue", resourceCulture);
            }
        }
        
        public static string Adjust_Adjust {
            get {
                return ResourceManager.GetString("Adjust.Adjust", resourceCulture);
            }
        }
        
        public static string Adjust_AdjustInfo {
            get {
                return ResourceManager.GetString("Adjust.AdjustInfo", resourceCulture);
            }
        }
        
        public static string Adjust_Adjusting {
            get {
                return ResourceManager.GetString("Adjust.Adjusting", resourceCulture);
            }
        }
        
        public static string Adjust_AdjustNull {
            get {
                return ResourceManager.GetString("Adjust.AdjustNull", resourceCulture);
            }
        }
        
        public static string Adjust_AdjustParameter {
            get {
                return ResourceManager.GetString("Adjust.AdjustParameter", resourceCulture);
            }
        }
        
        public static string Adjust_AskAdjustDevices {
            get {
                return ResourceManager.GetString("Adjust.AskAdjustDevices", resourceCulture);
            }
        }
        
        public static string Adjust_AskDeleteAllAcquired {
            get {
                return ResourceManager.GetString("Adjust.AskDeleteAllAcquired", resourceCulture);
            }
        }
        
        public static string Adjust_AskDeleteLastAcquired {
            get {
                return ResourceManager.GetString("Adjust.AskDeleteLastAcquired", resourceCulture);
            }
        }
        
        public static string Adjust_AskNullAdjustDevices {
            get {
                return ResourceManager.GetString("Adjust.AskNullAdjustDevices", resourceCulture);
            }
        }
        
        public static string Adjust_AskResetAdjust {
            get {
                return ResourceManager.GetString("Adjust.AskResetAdjust", resourceCulture);
            }
        }
        
        public static string Adjust_CalibrationMode {
            get {
                return ResourceManager.GetString("Adjust.CalibrationMode", resourceCulture);
            }
        }
        
        public static string Adjust_CalibrationModeBack {
            get {
                return ResourceManager.GetString("Adjust.CalibrationModeBack", resourceCulture);
            }
        }
        
        public static string Adjust_CalibrationModeFront {
            get {
                return ResourceManager.GetString("Adjust.CalibrationModeFront", resourceCulture);
            }
        }
        
        public static string Adjust_CalibrationModeOff {
            get {
                return ResourceManager.GetString("Adjust.CalibrationModeOff", resourceCulture);
            }
        }
        
        public static string Adjust_DeleteAcquired {
            get {
                return ResourceManager.GetString("Adjust.DeleteAcquired", resourceCulture);
            }
        }
        
        public static string Adjust_DeleteAcquiredError {
            get {
                return ResourceManager.GetString("Adjust.DeleteAcquiredError", resourceCulture);
            }
        }
        
        public static string Adjust_DeleteAll {
            get {
                return ResourceManager.GetString("Adjust.DeleteAll", resourceCulture);
            }
        }
        
        public static string Adjust_DeleteLast {
            get {
                return ResourceManager.GetString("Adjust.DeleteLast", resourceCulture);
            }
        }
        
        public static string Adjust_Error {
            get {
                return ResourceManager.GetString("Adjust.Error", resourceCulture);
            }
        }
        
        public static string Adjust_FactoryAdjust {
            get {
                return ResourceManager.GetString("Adjust.FactoryAdjust", resourceCulture);
            }
        }
        
        public static string Adjust_ManualInteractionInstruction {
            get {
                return ResourceManager.GetString("Adjust.ManualInteractionInstruction", resourceCulture);
            }
        }
        
        public static string Adjust_ManualInteractionTitle {
            get {
                return ResourceManager.GetString("Adjust.ManualInteractionTitle", resourceCulture);
            }
        }
        
        public static string Adjust_MixedReferenceAdjustabilityError {
            get {
                return ResourceManager.GetString("Adjust.MixedReferenceAdjustabilityError", resourceCulture);
            }
        }
        
        public static string Adjust_NoFactoryAdjust {
            get {
                return ResourceManager.GetString("Adjust.NoFactoryAdjust", resourceCulture);
            }
        }
        
        public static string Adjust_NoUserAdjust {
            get {
                return ResourceManager.GetString("Adjust.NoUserAdjust", resourceCulture);
            }
        }
        
        public static string Adjust_NoValues {
            get {
                return ResourceManager.GetString("Adjust.NoValues", resourceCulture);
            }
        }
        
        public static string Adjust_ReadAdjustInfo {
            get {
                return ResourceManager.GetString("Adjust.ReadAdjustInfo", resourceCulture);
            }
        }
        
        public static string Adjust_ReadAdjustInfoError {
            get {
                return ResourceManager.GetString("Adjust.ReadAdjustInfoError", resourceCulture);
            }
        }
        
        public static string Adjust_ReferenceDisallowed {
            get {
                return ResourceManager.GetString("Adjust.ReferenceDisallowed", resourceCulture);
            }
        }
        
        public static string Adjust_ReferenceTooFar {
            get {
                return ResourceManager.GetString("Adjust.ReferenceTooFar", resourceCulture);
            }
        }
        
        public static string Adjust_ReferenceTooHigh {
            get {
                return ResourceManager.GetString("Adjust.ReferenceTooHigh", resourceCulture);
            }
        }
        
        public static string Adjust_ReferenceTooLow {
            get {
                return ResourceManager.GetString("Adjust.ReferenceTooLow", resourceCulture);
            }
        }
        
        public static string Adjust_Refresh {
            get {
                return ResourceManager.GetString("Adjust.Refresh", resourceCulture);
            }
        }
        
        public static string Adjust_ResetAdjust {
            get {
                return ResourceManager.GetString("Adjust.ResetAdjust", resourceCulture);
            }
        }
        
        public static string Adjust_ResetAdjustError {
            get {
                return ResourceManager.GetString("Adjust.ResetAdjustError", resourceCulture);
            }
        }
        
        public static string Adjust_SetCalibrationMode {
            get {
                return ResourceManager.GetString("Adjust.SetCalibrationMode", resourceCulture);
            }
        }
        
        public static string Adjust_SetCalibrationModeError {
            get {
                return ResourceManager.GetString("Adjust.SetCalibrationModeError", resourceCulture);
            }
        }
        
        public static string Adjust_UserAdjust {
            get {
                return ResourceManager.GetString("Adjust.UserAdjust", resourceCulture);
            }
        }
        
        public static string AppCrash_ButtonContinue {
            get {
                return ResourceManager.GetString("AppCrash.ButtonContinue", resourceCulture);
            }
        }
        
        public static string AppCrash_ButtonExit {
            get {
                return ResourceManager.GetString("AppCrash.ButtonExit", resourceCulture);
            }
        }
        
        public static string AppCrash_ButtonRestart {
            get {
                return ResourceManager.GetString("AppCrash.ButtonRestart", resourceCulture);
            }
        }
        
        public static string AppCrash_Header {
            get {
                return ResourceManager.GetString("AppCrash.Header", resourceCulture);
            }
        }
        
        public static string AppCrash_Message {
            get {
                return ResourceManager.GetString("AppCrash.Message", resourceCulture);
            }
        }
        
        public static string AppCrash_MessageContinueOnly {
            get {
                return ResourceManager.GetString("AppCrash.MessageContinueOnly", resourceCulture);
            }
        }
        
        public static string AppLoading {
            get {
                return ResourceManager.GetString("AppLoading", resourceCulture);
            }
        }
        
        public static string Aw_AwResults {
            get {
                return ResourceManager.GetString("Aw.AwResults", resourceCulture);
            }
        }
        
        public static string Aw_AwSettings {
            get {
                return ResourceManager.GetString("Aw.AwSettings", resourceCulture);
            }
        }
        
        public static string Aw_Batch {
            get {
                return ResourceManager.GetString("Aw.Batch", resourceCulture);
            }
        }
        
        public static string Aw_Comments {
            get {
                return ResourceManager.GetString("Aw.Comments", resourceCulture);
            }
        }
        
        public static string Aw_Device {
            get {
                return ResourceManager.GetString("Aw.Device", resourceCulture);
            }
        }
        
        public static string Aw_Duration {
            get {
                return ResourceManager.GetString("Aw.Duration", resourceCulture);
            }
        }
        
        public static string Aw_Dwell {
            get {
                return ResourceManager.GetString("Aw.Dwell", resourceCulture);
            }
        }
        
        public static string Aw_HumiResult {
            get {
                return ResourceManager.GetString("Aw.HumiResult", resourceCulture);
            }
        }
        
        public static string Aw_HumiStability {
            get {
                return ResourceManager.GetString("Aw.HumiStability", resourceCulture);
            }
        }
        
        public static string Aw_InvalidLicense {
            get {
                return ResourceManager.GetString("Aw.InvalidLicense", resourceCulture);
            }
        }
        
        public static string Aw_InvalidValue {
            get {
                return ResourceManager.GetString("Aw.InvalidValue", resourceCulture);
            }
        }
        
        public static string Aw_License {
            get {
                return ResourceManager.GetString("Aw.License", resourceCulture);
            }
        }
        
        public static string Aw_MissingValue {
            get {
                return ResourceManager.GetString("Aw.MissingValue", resourceCulture);
            }
        }
        
        public static string Aw_Mode {
            get {
                return ResourceManager.GetString("Aw.Mode", resourceCulture);
            }
        }
        
        public static string Aw_ModeAWE {
            get {
                return ResourceManager.GetString("Aw.ModeAWE", resourceCulture);
            }
        }
        
        public static string Aw_ModeAWQ {
            get {
                return ResourceManager.GetString("Aw.ModeAWQ", resourceCulture);
            }
        }
        
        public static string Aw_Product {
            get {
                return ResourceManager.GetString("Aw.Product", resourceCulture);
            }
        }
        
        public static string Aw_Report {
            get {
                return ResourceManager.GetString("Aw.Report", resourceCulture);
            }
        }
        
        public static string Aw_ReportTime {
            get {
                return ResourceManager.GetString("Aw.ReportTime", resourceCulture);
            }
        }
        
        public static string Aw_Setpoint {
            get {
                return ResourceManager.GetString("Aw.Setpoint", resourceCulture);
            }
        }
        
        public static string Aw_Setpoints {
            get {
                return ResourceManager.GetString("Aw.Setpoints", resourceCulture);
            }
        }
        
        public static string Aw_Settings {
            get {
                return ResourceManager.GetString("Aw.Settings", resourceCulture);
            }
        }
        
        public static string Aw_Stability {
            get {
                return ResourceManager.GetString("Aw.Stability", resourceCulture);
            }
        }
        
        public static string Aw_Stable {
            get {
                return ResourceManager.GetString("Aw.Stable", resourceCulture);
            }
        }
        
        public static string Aw_StartTime {
            get {
                return ResourceManager.GetString("Aw.StartTime", resourceCulture);
            }
        }
        
        public static string Aw_TempResult {
            get {
                return ResourceManager.GetString("Aw.TempResult", resourceCulture);
            }
        }
        
        public static string Aw_TempSetpoint {
            get {
                return ResourceManager.GetString("Aw.TempSetpoint", resourceCulture);
            }
        }
        
        public static string Aw_TempStability {
            get {
                return ResourceManager.GetString("Aw.TempStability", resourceCulture);
            }
        }
        
        public static string Aw_WaitTimeMinutes {
            get {
                return ResourceManager.GetString("Aw.WaitTimeMinutes", resourceCulture);
            }
        }
        
        public static string Calibration_AskForCalibration {
            get {
                return ResourceManager.GetString("Calibration.AskForCalibration", resourceCulture);
            }
        }
        
        public static string Calibration_Calibrate {
            get {
                return ResourceManager.GetString("Calibration.Calibrate", resourceCulture);
            }
        }
        
        public static string Calibration_CalibrationHistory {
            get {
                return ResourceManager.GetString("Calibration.CalibrationHistory", resourceCulture);
            }
        }
        
        public static string Calibration_CalibrationTyp {
            get {
                return ResourceManager.GetString("Calibration.CalibrationTyp", resourceCulture);
            }
        }
        
        public static string Calibration_DeleteCalibrationsText {
            get {
                return ResourceManager.GetString("Calibration.DeleteCalibrationsText", resourceCulture);
            }
        }
        
        public static string Calibration_Environment {
            get {
                return ResourceManager.GetString("Calibration.Environment", resourceCulture);
            }
        }
        
        public static string Calibration_Input {
            get {
                return ResourceManager.GetString("Calibration.Input", resourceCulture);
            }
        }
        
        public static string Calibration_LoadCalibrationsText {
            get {
                return ResourceManager.GetString("Calibration.LoadCalibrationsText", resourceCulture);
            }
        }
        
        public static string Calibration_LoadCalibrationsTitle {
            get {
                return ResourceManager.GetString("Calibration.LoadCalibrationsTitle", resourceCulture);
            }
        }
        
        public static string Calibration_Measured {
            get {
                return ResourceManager.GetString("Calibration.Measured", resourceCulture);
            }
        }
        
        public static string Calibration_Output {
            get {
                return ResourceManager.GetString("Calibration.Output", resourceCulture);
            }
        }
        
        public static string Calibration_Parameter {
            get {
                return ResourceManager.GetString("Calibration.Parameter", resourceCulture);
            }
        }
        
        public static string Calibration_RefInfo {
            get {
                return ResourceManager.GetString("Calibration.RefInfo", resourceCulture);
            }
        }
        
        public static string Calibration_RefSerial {
            get {
                return ResourceManager.GetString("Calibration.RefSerial", resourceCulture);
            }
        }
        
        public static string Calibration_Tolerance {
            get {
                return ResourceManager.GetString("Calibration.Tolerance", resourceCulture);
            }
        }
        
        public static string Calibration_ToleranceHi {
            get {
                return ResourceManager.GetString("Calibration.ToleranceHi", resourceCulture);
            }
        }
        
        public static string Calibration_ToleranceLo {
            get {
                return ResourceManager.GetString("Calibration.ToleranceLo", resourceCulture);
            }
        }
        
        public static string Calibration_Type {
            get {
                return ResourceManager.GetString("Calibration.Type", resourceCulture);
            }
        }
        
        public static string Common_About {
            get {
                return ResourceManager.GetString("Common.About", resourceCulture);
            }
        }
        
        public static string Common_Absolute {
            get {
                return ResourceManager.GetString("Common.Absolute", resourceCulture);
            }
        }
        
        public static string Common_Adjustment {
            get {
                return ResourceManager.GetString("Common.Adjustment", resourceCulture);
            }
        }
        
        public static string Common_Aw {
            get {
                return ResourceManager.GetString("Common.Aw", resourceCulture);
            }
        }
        
        public static string Common_BACK {
            get {
                return ResourceManager.GetString("Common.BACK", resourceCulture);
            }
        }
        
        public static string Common_Calibration {
            get {
                return ResourceManager.GetString("Common.Calibration", resourceCulture);
            }
        }
        
        public static string Common_CANCEL {
            get {
                return ResourceManager.GetString("Common.CANCEL", resourceCulture);
            }
        }
        
        public static string Common_Change {
            get {
                return ResourceManager.GetString("Common.Change", resourceCulture);
            }
        }
        
        public static string Common_Clear {
            get {
                return ResourceManager.GetString("Common.Clear", resourceCulture);
            }
        }
        
        public static string Common_CLOSE {
            get {
                return ResourceManager.GetString("Common.CLOSE", resourceCulture);
            }
        }
        
        public static string Common_Comment {
            get {
                return ResourceManager.GetString("Common.Comment", resourceCulture);
            }
        }
        
        public static string Common_Configuration {
            get {
                return ResourceManager.GetString("Common.Configuration", resourceCulture);
            }
        }
        
        public static string Common_Continue {
            get {
                return ResourceManager.GetString("Common.Continue", resourceCulture);
            }
        }
        
        public static string Common_Data {
            get {
                return ResourceManager.GetString("Common.Data", resourceCulture);
            }
        }
        
        public static string Common_Datasheet {
            get {
                return ResourceManager.GetString("Common.Datasheet", resourceCulture);
            }
        }
        
        public static string Common_Date {
            get {
                return ResourceManager.GetString("Common.Date", resourceCulture);
            }
        }
        
        public static string Common_Delete {
            get {
                return ResourceManager.GetString("Common.Delete", resourceCulture);
            }
        }
        
        public static string Common_Device {
            get {
                return ResourceManager.GetString("Common.Device", resourceCulture);
            }
        }
        
        public static string Common_Difference {
            get {
                return ResourceManager.GetString("Common.Difference", resourceCulture);
            }
        }
        
        public static string Common_DOWNLOAD {
            get {
                return ResourceManager.GetString("Common.DOWNLOAD", resourceCulture);
            }
        }
        
        public static string Common_Duration {
            get {
                return ResourceManager.GetString("Common.Duration", resourceCulture);
            }
        }
        
        public static string Common_ErrorOccured {
            get {
                return ResourceManager.GetString("Common.ErrorOccured", resourceCulture);
            }
        }
        
        public static string Common_EXTRAS {
            get {
                return ResourceManager.GetString("Common.EXTRAS", resourceCulture);
            }
        }
        
        public static string Common_FAIL {
            get {
                return ResourceManager.GetString("Common.FAIL", resourceCulture);
            }
        }
        
        public static string Common_Filename {
            get {
                return ResourceManager.GetString("Common.Filename", resourceCulture);
            }
        }
        
        public static string Common_Files {
            get {
                return ResourceManager.GetString("Common.Files", resourceCulture);
            }
        }
        
        public static string Common_FINISH {
            get {
                return ResourceManager.GetString("Common.FINISH", resourceCulture);
            }
        }
        
        public static string Common_Forum {
            get {
                return ResourceManager.GetString("Common.Forum", resourceCulture);
            }
        }
        
        public static string Common_Help {
            get {
                return ResourceManager.GetString("Common.Help", resourceCulture);
            }
        }
        
        public static string Common_Humidity {
            get {
                return ResourceManager.GetString("Common.Humidity", resourceCulture);
            }
        }
        
        public static string Common_Interface {
            get {
                return ResourceManager.GetString("Common.Interface", resourceCulture);
            }
        }
        
        public static string Common_Limited {
            get {
                return ResourceManager.GetString("Common.Limited", resourceCulture);
            }
        }
        
        public static string Common_LOAD {
            get {
                return ResourceManager.GetString("Common.LOAD", resourceCulture);
            }
        }
        
        public static string Common_LoadedSuccessfully {
            get {
                return ResourceManager.GetString("Common.LoadedSuccessfully", resourceCulture);
            }
        }
        
        public static string Common_LoadFirmware {
            get {
                return ResourceManager.GetString("Common.LoadFirmware", resourceCulture);
            }
        }
        
        public static string Common_Logging {
            get {
                return ResourceManager.GetString("Common.Logging", resourceCulture);
            }
        }
        
        public static string Common_ManualInput {
            get {
                return ResourceManager.GetString("Common.ManualInput", resourceCulture);
            }
        }
        
        public static string Common_Measured {
            get {
                return ResourceManager.GetString("Common.Measured", resourceCulture);
            }
        }
        
        public static string Common_Measurement {
            get {
                return ResourceManager.GetString("Common.Measurement", resourceCulture);
            }
        }
        
        public static string Common_NEXT {
            get {
                return ResourceManager.GetString("Common.NEXT", resourceCulture);
            }
        }
        
        public static string Common_No {
            get {
                return ResourceManager.GetString("Common.No", resourceCulture);
            }
        }
        
        public static string Common_NoData {
            get {
                return ResourceManager.GetString("Common.NoData", resourceCulture);
            }
        }
        
        public static string Common_NotSupported {
            get {
                return ResourceManager.GetString("Common.NotSupported", resourceCulture);
            }
        }
        
        public static string Common_OK {
            get {
                return ResourceManager.GetString("Common.OK", resourceCulture);
            }
        }
        
        public static string Common_OnlineManual {
            get {
                return ResourceManager.GetString("Common.OnlineManual", resourceCulture);
            }
        }
        
        public static string Common_OPEN {
            get {
                return ResourceManager.GetString("Common.OPEN", resourceCulture);
            }
        }
        
        public static string Common_OpenFile {
            get {
                return ResourceManager.GetString("Common.OpenFile", resourceCulture);
            }
        }
        
        public static string Common_PASS {
            get {
                return ResourceManager.GetString("Common.PASS", resourceCulture);
            }
        }
        
        public static string Common_Percent {
            get {
                return ResourceManager.GetString("Common.Percent", resourceCulture);
            }
        }
        
        public static string Common_Read {
            get {
                return ResourceManager.GetString("Common.Read", resourceCulture);
            }
        }
        
        public static string Common_ReadingData {
            get {
                return ResourceManager.GetString("Common.ReadingData", resourceCulture);
            }
        }
        
        public static string Common_ReadingError {
            get {
                return ResourceManager.GetString("Common.ReadingError", resourceCulture);
            }
        }
        
        public static string Common_ReadingOk {
            get {
                return ResourceManager.GetString("Common.ReadingOk", resourceCulture);
            }
        }
        
        public static string Common_ReadingStatus {
            get {
                return ResourceManager.GetString("Common.ReadingStatus", resourceCulture);
            }
        }
        
        public static string Common_Reference {
            get {
                return ResourceManager.GetString("Common.Reference", resourceCulture);
            }
        }
        
        public static string Common_ReferenceInfo {
            get {
                return ResourceManager.GetString("Common.ReferenceInfo", resourceCulture);
            }
        }
        
        public static string Common_ReferenceValue {
            get {
                return ResourceManager.GetString("Common.ReferenceValue", resourceCulture);
            }
        }
        
        public static string Common_Relais {
            get {
                return ResourceManager.GetString("Common.Relais", resourceCulture);
            }
        }
        
        public static string Common_Report {
            get {
                return ResourceManager.GetString("Common.Report", resourceCulture);
            }
        }
        
        public static string Common_Reset {
            get {
                return ResourceManager.GetString("Common.Reset", resourceCulture);
            }
        }
        
        public static string Common_Result {
            get {
                return ResourceManager.GetString("Common.Result", resourceCulture);
            }
        }
        
        public static string Common_SAVE {
            get {
                return ResourceManager.GetString("Common.SAVE", resourceCulture);
            }
        }
        
        public static string Common_SaveFileText {
            get {
                return ResourceManager.GetString("Common.SaveFileText", resourceCulture);
            }
        }
        
        public static string Common_SelectFile {
            get {
                return ResourceManager.GetString("Common.SelectFile", resourceCulture);
            }
        }
        
        public static string Common_Serial {
            get {
                return ResourceManager.GetString("Common.Serial", resourceCulture);
            }
        }
        
        public static string Common_Set {
            get {
                return ResourceManager.GetString("Common.Set", resourceCulture);
            }
        }
        
        public static string Common_ShortInstruction {
            get {
                return ResourceManager.GetString("Common.ShortInstruction", resourceCulture);
            }
        }
        
        public static string Common_START {
            get {
                return ResourceManager.GetString("Common.START", resourceCulture);
            }
        }
        
        public static string Common_Statistic {
            get {
                return ResourceManager.GetString("Common.Statistic", resourceCulture);
            }
        }
        
        public static string Common_Status {
            get {
                return ResourceManager.GetString("Common.Status", resourceCulture);
            }
        }
        
        public static string Common_STOP {
            get {
                return ResourceManager.GetString("Common.STOP", resourceCulture);
            }
        }
        
        public static string Common_Support {
            get {
                return ResourceManager.GetString("Common.Support", resourceCulture);
            }
        }
        
        public static string Common_SupportEmail {
            get {
                return ResourceManager.GetString("Common.SupportEmail", resourceCulture);
            }
        }
        
        public static string Common_SupportPhone {
            get {
                return ResourceManager.GetString("Common.SupportPhone", resourceCulture);
            }
        }
        
        public static string Common_Sync {
            get {
                return ResourceManager.GetString("Common.Sync", resourceCulture);
            }
        }
        
        public static string Common_Temperature {
            get {
                return ResourceManager.GetString("Common.Temperature", resourceCulture);
            }
        }
        
        public static string Common_TemplateNotFound {
            get {
                return ResourceManager.GetString("Common.TemplateNotFound", resourceCulture);
            }
        }
        
        public static string Common_Trend {
            get {
                return ResourceManager.GetString("Common.Trend", resourceCulture);
            }
        }
        
        public static string Common_UPDATE {
            get {
                return ResourceManager.GetString("Common.UPDATE", resourceCulture);
            }
        }
        
        public static string Common_Version {
            get {
                return ResourceManager.GetString("Common.Version", resourceCulture);
            }
        }
        
        public static string Common_Write {
            get {
                return ResourceManager.GetString("Common.Write", resourceCulture);
            }
        }
        
        public static string Common_Writing {
            get {
                return ResourceManager.GetString("Common.Writing", resourceCulture);
            }
        }
        
        public static string Common_WritingData {
            get {
                return ResourceManager.GetString("Common.WritingData", resourceCulture);
            }
        }
        
        public static string Common_WritingError {
            get {
                return ResourceManager.GetString("Common.WritingError", resourceCulture);
            }
        }
        
        public static string Common_WritingOk {
            get {
                return ResourceManager.GetString("Common.WritingOk", resourceCulture);
            }
        }
        
        public static string Common_WrongDevice {
            get {
                return ResourceManager.GetString("Common.WrongDevice", resourceCulture);
            }
        }
        
        public static string Common_Yes {
            get {
                return ResourceManager.GetString("Common.Yes", resourceCulture);
            }
        }
        
        public static string Config_AddressChanged {
            get {
                return ResourceManager.GetString("Config.AddressChanged", resourceCulture);
            }
        }
        
        public static string Config_AnalogOutputUnavailable {
            get {
                return ResourceManager.GetString("Config.AnalogOutputUnavailable", resourceCulture);
            }
        }
        
        public static string Config_ChangeRS485Addr {
            get {
                return ResourceManager.GetString("Config.ChangeRS485Addr", resourceCulture);
            }
        }
        
        public static string Config_ChangeSwitchLock {
            get {
                return ResourceManager.GetString("Config.ChangeSwitchLock", resourceCulture);
            }
        }
        
        public static string Config_ChangeWriteProtection {
            get {
                return ResourceManager.GetString("Config.ChangeWriteProtection", resourceCulture);
            }
        }
        
        public static string Config_CharRange {
            get {
                return ResourceManager.GetString("Config.CharRange", resourceCulture);
            }
        }
        
        public static string Config_CommunicationError {
            get {
                return ResourceManager.GetString("Config.CommunicationError", resourceCulture);
            }
        }
        
        public static string Config_EnterNewAddr {
            get {
                return ResourceManager.GetString("Config.EnterNewAddr", resourceCulture);
            }
        }
        
        public static string Config_EnterPassword {
            get {
                return ResourceManager.GetString("Config.EnterPassword", resourceCulture);
            }
        }
        
        public static string Config_MaintenanceModeChanged {
            get {
                return ResourceManager.GetString("Config.MaintenanceModeChanged", resourceCulture);
            }
        }
        
        public static string Config_MaxChars {
            get {
                return ResourceManager.GetString("Config.MaxChars", resourceCulture);
            }
        }
        
        public static string Config_OutputSelectionsReset {
            get {
                return ResourceManager.GetString("Config.OutputSelectionsReset", resourceCulture);
            }
        }
        
        public static string Config_PasswordError {
            get {
                return ResourceManager.GetString("Config.PasswordError", resourceCulture);
            }
        }
        
        public static string Config_ProtectionChanged {
            get {
                return ResourceManager.GetString("Config.ProtectionChanged", resourceCulture);
            }
        }
        
        public static string Config_RelaisChanged {
            get {
                return ResourceManager.GetString("Config.RelaisChanged", resourceCulture);
            }
        }
        
        public static string Config_SwitchLockChanged {
            get {
                return ResourceManager.GetString("Config.SwitchLockChanged", resourceCulture);
            }
        }
        
        public static string Config_ValidationErrorsPreventWrite {
            get {
                return ResourceManager.GetString("Config.ValidationErrorsPreventWrite", resourceCulture);
            }
        }
        
        public static string Config_WriteProtected {
            get {
                return ResourceManager.GetString("Config.WriteProtected", resourceCulture);
            }
        }
        
        public static string DeleteData {
            get {
                return ResourceManager.GetString("DeleteData", resourceCulture);
            }
        }
        
        public static string DeleteDataText {
            get {
                return ResourceManager.GetString("DeleteDataText", resourceCulture);
            }
        }
        
        public static string DeleteFiles {
            get {
                return ResourceManager.GetString("DeleteFiles", resourceCulture);
            }
        }
        
        public static string Device {
            get {
                return ResourceManager.GetString("Device", resourceCulture);
            }
        }
        
        public static string Device_FileError {
            get {
                return ResourceManager.GetString("Device.FileError", resourceCulture);
            }
        }
        
        public static string Device_FirmwareUpdateError {
            get {
                return ResourceManager.GetString("Device.FirmwareUpdateError", resourceCulture);
            }
        }
        
        public static string Device_FirmwareUpdateWarning {
            get {
                return ResourceManager.GetString("Device.FirmwareUpdateWarning", resourceCulture);
            }
        }
        
        public static string DeviceManager_FWFileCurrentVersionTooOld {
            get {
                return ResourceManager.GetString("DeviceManager.FWFileCurrentVersionTooOld", resourceCulture);
            }
        }
        
        public static string DeviceManager_FwFileIgnoreThisErrorAndContinue {
            get {
                return ResourceManager.GetString("DeviceManager.FwFileIgnoreThisErrorAndContinue", resourceCulture);
            }
        }
        
        public static string DeviceManager_FWFileIsInvalid {
            get {
                return ResourceManager.GetString("DeviceManager.FWFileIsInvalid", resourceCulture);
            }
        }
        
        public static string DeviceManager_FWFileIsNotAccessible {
            get {
                return ResourceManager.GetString("DeviceManager.FWFileIsNotAccessible", resourceCulture);
            }
        }
        
        public static string DeviceManager_FWFileOlderOrSameVersion {
            get {
                return ResourceManager.GetString("DeviceManager.FWFileOlderOrSameVersion", resourceCulture);
            }
        }
        
        public static string DeviceManager_FWFileWrongDevice {
            get {
                return ResourceManager.GetString("DeviceManager.FWFileWrongDevice", resourceCulture);
            }
        }
        
        public static string DeviceManager_UpdateFirmware {
            get {
                return ResourceManager.GetString("DeviceManager.UpdateFirmware", resourceCulture);
            }
        }
        
        public static string DeviceManager_UpdateText {
            get {
                return ResourceManager.GetString("DeviceManager.UpdateText", resourceCulture);
            }
        }
        
        public static string DeviceManager_UpdateText2 {
            get {
                return ResourceManager.GetString("DeviceManager.UpdateText2", resourceCulture);
            }
        }
        
        public static string DeviceManager_UpdatingFirmware {
            get {
                return ResourceManager.GetString("DeviceManager.UpdatingFirmware", resourceCulture);
            }
        }
        
        public static string DeviceManager_UpdatingFirmwareProgress {
            get {
                return ResourceManager.GetString("DeviceManager.UpdatingFirmwareProgress", resourceCulture);
            }
        }
        
        public static string Dialog_EnterTemplateName {
            get {
                return ResourceManager.GetString("Dialog.EnterTemplateName", resourceCulture);
            }
        }
        
        public static string Dialog_LAN {
            get {
                return ResourceManager.GetString("Dialog.LAN", resourceCulture);
            }
        }
        
        public static string Dialog_NFC {
            get {
                return ResourceManager.GetString("Dialog.NFC", resourceCulture);
            }
        }
        
        public static string Dialog_OpenTemplate {
            get {
                return ResourceManager.GetString("Dialog.OpenTemplate", resourceCulture);
            }
        }
        
        public static string Dialog_QR {
            get {
                return ResourceManager.GetString("Dialog.QR", resourceCulture);
            }
        }
        
        public static string Dialog_SaveTemplate {
            get {
                return ResourceManager.GetString("Dialog.SaveTemplate", resourceCulture);
            }
        }
        
        public static string Dialog_USB {
            get {
                return ResourceManager.GetString("Dialog.USB", resourceCulture);
            }
        }
        
        public static string Files {
            get {
                return ResourceManager.GetString("Files", resourceCulture);
            }
        }
        
        public static string Finder_AddDeviceWizard {
            get {
                return ResourceManager.GetString("Finder.AddDeviceWizard", resourceCulture);
            }
        }
        
        public static string Finder_AnyDevice {
            get {
                return ResourceManager.GetString("Finder.AnyDevice", resourceCulture);
            }
        }
        
        public static string Finder_Check {
            get {
                return ResourceManager.GetString("Finder.Check", resourceCulture);
            }
        }
        
        public static string Finder_FindDevice {
            get {
                return ResourceManager.GetString("Finder.FindDevice", resourceCulture);
            }
        }
        
        public static string Finder_InstallUsbDriver {
            get {
                return ResourceManager.GetString("Finder.InstallUsbDriver", resourceCulture);
            }
        }
        
        public static string Finder_Interface {
            get {
                return ResourceManager.GetString("Finder.Interface", resourceCulture);
            }
        }
        
        public static string Finder_ManualSearchCOM {
            get {
                return ResourceManager.GetString("Finder.ManualSearchCOM", resourceCulture);
            }
        }
        
        public static string Finder_ManualSearchNFC {
            get {
                return ResourceManager.GetString("Finder.ManualSearchNFC", resourceCulture);
            }
        }
        
        public static string Finder_ManualSearchRO {
            get {
                return ResourceManager.GetString("Finder.ManualSearchRO", resourceCulture);
            }
        }
        
        public static string Finder_ManualSearchUSB {
            get {
                return ResourceManager.GetString("Finder.ManualSearchUSB", resourceCulture);
            }
        }
        
        public static string Finder_NoDeviceText {
            get {
                return ResourceManager.GetString("Finder.NoDeviceText", resourceCulture);
            }
        }
        
        public static string Finder_ReadConfig {
            get {
                return ResourceManager.GetString("Finder.ReadConfig", resourceCulture);
            }
        }
        
        public static string Finder_ScanInterval {
            get {
                return ResourceManager.GetString("Finder.ScanInterval", resourceCulture);
            }
        }
        
        public static string Finder_SearchAgain {
            get {
                return ResourceManager.GetString("Finder.SearchAgain", resourceCulture);
            }
        }
        
        public static string Finder_SearchCOM {
            get {
                return ResourceManager.GetString("Finder.SearchCOM", resourceCulture);
            }
        }
        
        public static string Finder_SearchDeviceType {
            get {
                return ResourceManager.GetString("Finder.SearchDeviceType", resourceCulture);
            }
        }
        
        public static string Finder_SearchNFC {
            get {
                return ResourceManager.GetString("Finder.SearchNFC", resourceCulture);
            }
        }
        
        public static string Finder_SearchOffline {
            get {
                return ResourceManager.GetString("Finder.SearchOffline", resourceCulture);
            }
        }
        
        public static string Finder_SearchOnline {
            get {
                return ResourceManager.GetString("Finder.SearchOnline", resourceCulture);
            }
        }
        
        public static string Finder_SearchUSB {
            get {
                return ResourceManager.GetString("Finder.SearchUSB", resourceCulture);
            }
        }
        
        public static string Finder_SelectConnType {
            get {
                return ResourceManager.GetString("Finder.SelectConnType", resourceCulture);
            }
        }
        
        public static string Finder_WaitScanner {
            get {
                return ResourceManager.GetString("Finder.WaitScanner", resourceCulture);
            }
        }
        
        public static string Finder_WriteConfig {
            get {
                return ResourceManager.GetString("Finder.WriteConfig", resourceCulture);
            }
        }
        
        public static string FindUsb {
            get {
                return ResourceManager.GetString("FindUsb", resourceCulture);
            }
        }
        
        public static string Legal_About {
            get {
                return ResourceManager.GetString("Legal.About", resourceCulture);
            }
        }
        
        public static string Legal_Copyright {
            get {
                return ResourceManager.GetString("Legal.Copyright", resourceCulture);
            }
        }
        
        public static string Legal_Imprint {
            get {
                return ResourceManager.GetString("Legal.Imprint", resourceCulture);
            }
        }
        
        public static string Legal_Link {
            get {
                return ResourceManager.GetString("Legal.Link", resourceCulture);
            }
        }
        
        public static string Legal_OpenSourceSoftware {
            get {
                return ResourceManager.GetString("Legal.OpenSourceSoftware", resourceCulture);
            }
        }
        
        public static string Legal_PackageName {
            get {
                return ResourceManager.GetString("Legal.PackageName", resourceCulture);
            }
        }
        
        public static string Legal_PrivacyPolicy {
            get {
                return ResourceManager.GetString("Legal.PrivacyPolicy", resourceCulture);
            }
        }
        
        public static string Legal_Repository {
            get {
                return ResourceManager.GetString("Legal.Repository", resourceCulture);
            }
        }
        
        public static string Logging_AlarmsNotEnabled {
            get {
                return ResourceManager.GetString("Logging.AlarmsNotEnabled", resourceCulture);
            }
        }
        
        public static string Logging_Average {
            get {
                return ResourceManager.GetString("Logging.Average", resourceCulture);
            }
        }
        
        public static string Logging_BatteryStatus {
            get {
                return ResourceManager.GetString("Logging.BatteryStatus", resourceCulture);
            }
        }
        
        public static string Logging_Begin {
            get {
                return ResourceManager.GetString("Logging.Begin", resourceCulture);
            }
        }
        
        public static string Logging_Count {
            get {
                return ResourceManager.GetString("Logging.Count", resourceCulture);
            }
        }
        
        public static string Logging_CreationDate {
            get {
                return ResourceManager.GetString("Logging.CreationDate", resourceCulture);
            }
        }
        
        public static string Logging_CsvReport {
            get {
                return ResourceManager.GetString("Logging.CsvReport", resourceCulture);
            }
        }
        
        public static string Logging_Download {
            get {
                return ResourceManager.GetString("Logging.Download", resourceCulture);
            }
        }
        
        public static string Logging_Downloading {
            get {
                return ResourceManager.GetString("Logging.Downloading", resourceCulture);
            }
        }
        
        public static string Logging_DownloadSuccess {
            get {
                return ResourceManager.GetString("Logging.DownloadSuccess", resourceCulture);
            }
        }
        
        public static string Logging_End {
            get {
                return ResourceManager.GetString("Logging.End", resourceCulture);
            }
        }
        
        public static string Logging_ExcelReport {
            get {
                return ResourceManager.GetString("Logging.ExcelReport", resourceCulture);
            }
        }
        
        public static string Logging_Export {
            get {
                return ResourceManager.GetString("Logging.Export", resourceCulture);
            }
        }
        
        public static string Logging_FirstItem {
            get {
                return ResourceManager.GetString("Logging.FirstItem", resourceCulture);
            }
        }
        
        public static string Logging_Import {
            get {
                return ResourceManager.GetString("Logging.Import", resourceCulture);
            }
        }
        
        public static string Logging_Interval {
            get {
                return ResourceManager.GetString("Logging.Interval", resourceCulture);
            }
        }
        
        public static string Logging_LastItem {
            get {
                return ResourceManager.GetString("Logging.LastItem", resourceCulture);
            }
        }
        
        public static string Logging_LogFileNotFound {
            get {
                return ResourceManager.GetString("Logging.LogFileNotFound", resourceCulture);
            }
        }
        
        public static string Logging_Logging {
            get {
                return ResourceManager.GetString("Logging.Logging", resourceCulture);
            }
        }
        
        public static string Logging_LoggingStarted {
            get {
                return ResourceManager.GetString("Logging.LoggingStarted", resourceCulture);
            }
        }
        
        public static string Logging_LoggingStopped {
            get {
                return ResourceManager.GetString("Logging.LoggingStopped", resourceCulture);
            }
        }
        
        public static string Logging_Maximum {
            get {
                return ResourceManager.GetString("Logging.Maximum", resourceCulture);
            }
        }
        
        public static string Logging_Minimum {
            get {
                return ResourceManager.GetString("Logging.Minimum", resourceCulture);
            }
        }
        
        public static string Logging_MKT {
            get {
                return ResourceManager.GetString("Logging.MKT", resourceCulture);
            }
        }
        
        public static string Logging_NoAlarms {
            get {
                return ResourceManager.GetString("Logging.NoAlarms", resourceCulture);
            }
        }
        
        public static string Logging_OverwriteWarningText {
            get {
                return ResourceManager.GetString("Logging.OverwriteWarningText", resourceCulture);
            }
        }
        
        public static string Logging_OverwriteWarningTitle {
            get {
                return ResourceManager.GetString("Logging.OverwriteWarningTitle", resourceCulture);
            }
        }
        
        public static string Logging_PdfReport {
            get {
                return ResourceManager.GetString("Logging.PdfReport", resourceCulture);
            }
        }
        
        public static string Logging_ReportPeriod {
            get {
                return ResourceManager.GetString("Logging.ReportPeriod", resourceCulture);
            }
        }
        
        public static string Logging_ReportTimeRangeError {
            get {
                return ResourceManager.GetString("Logging.ReportTimeRangeError", resourceCulture);
            }
        }
        
        public static string Logging_Saving {
            get {
                return ResourceManager.GetString("Logging.Saving", resourceCulture);
            }
        }
        
        public static string Logging_StdDeviation {
            get {
                return ResourceManager.GetString("Logging.StdDeviation", resourceCulture);
            }
        }
        
        public static string Logging_Time {
            get {
                return ResourceManager.GetString("Logging.Time", resourceCulture);
            }
        }
        
        public static string Logging_TimeDeviation {
            get {
                return ResourceManager.GetString("Logging.TimeDeviation", resourceCulture);
            }
        }
        
        public static string Logging_TimeStamp {
            get {
                return ResourceManager.GetString("Logging.TimeStamp", resourceCulture);
            }
        }
        
        public static string Logging_ValuesOutOfLimit {
            get {
                return ResourceManager.GetString("Logging.ValuesOutOfLimit", resourceCulture);
            }
        }
        
        public static string Measurement {
            get {
                return ResourceManager.GetString("Measurement", resourceCulture);
            }
        }
        
        public static string Menu_AddDevice {
            get {
                return ResourceManager.GetString("Menu.AddDevice", resourceCulture);
            }
        }
        
        public static string Menu_NfcPowerlessConfig {
            get {
                return ResourceManager.GetString("Menu.NfcPowerlessConfig", resourceCulture);
            }
        }
        
        public static string Menu_QrCode {
            get {
                return ResourceManager.GetString("Menu.QrCode", resourceCulture);
            }
        }
        
        public static string Menu_SoftwareSettings {
            get {
                return ResourceManager.GetString("Menu.SoftwareSettings", resourceCulture);
            }
        }
        
        public static string Powerless {
            get {
                return ResourceManager.GetString("Powerless", resourceCulture);
            }
        }
        
        public static string Powerless_NfcReaderNotFound {
            get {
                return ResourceManager.GetString("Powerless.NfcReaderNotFound", resourceCulture);
            }
        }
        
        public static string Powerless_UnknownDevice {
            get {
                return ResourceManager.GetString("Powerless.UnknownDevice", resourceCulture);
            }
        }
        
        public static string QrCode_Datasheet {
            get {
                return ResourceManager.GetString("QrCode.Datasheet", resourceCulture);
            }
        }
        
        public static string QrCode_ScanAgain {
            get {
                return ResourceManager.GetString("QrCode.ScanAgain", resourceCulture);
            }
        }
        
        public static string QrCode_ShortInstructionManual {
            get {
                return ResourceManager.GetString("QrCode.ShortInstructionManual", resourceCulture);
            }
        }
        
        public static string Rel {
            get {
                return ResourceManager.GetString("Rel", resourceCulture);
            }
        }
        
        public static string RemoveSelectedDevice {
            get {
                return ResourceManager.GetString("RemoveSelectedDevice", resourceCulture);
            }
        }
        
        public static string Searching {
            get {
                return ResourceManager.GetString("Searching", resourceCulture);
            }
        }
        
        public static string Settings {
            get {
                return ResourceManager.GetString("Settings", resourceCulture);
            }
        }
        
        public static string Time {
            get {
                return ResourceManager.GetString("Time", resourceCulture);
            }
        }
        
        public static string ValidationError_Boolean {
            get {
                return ResourceManager.GetString("ValidationError.Boolean", resourceCulture);
            }
        }
        
        public static string ValidationError_DateTime {
            get {
                return ResourceManager.GetString("ValidationError.DateTime", resourceCulture);
            }
        }
        
        public static string ValidationError_Enum {
            get {
                return ResourceManager.GetString("ValidationError.Enum", resourceCulture);
            }
        }
        
        public static string ValidationError_Generic {
            get {
                return ResourceManager.GetString("ValidationError.Generic", resourceCulture);
            }
        }
        
        public static string ValidationError_GUID {
            get {
                return ResourceManager.GetString("ValidationError.GUID", resourceCulture);
            }
        }
        
        public static string ValidationError_Number {
            get {
                return ResourceManager.GetString("ValidationError.Number", resourceCulture);
            }
        }
        
        public static string ValidationError_TimeSpan {
            get {
                return ResourceManager.GetString("ValidationError.TimeSpan", resourceCulture);
            }
        }
        
        public static string ValidationError_WrongType {
            get {
                return ResourceManager.GetString("ValidationError.WrongType", resourceCulture);
            }
        }
    }
}
