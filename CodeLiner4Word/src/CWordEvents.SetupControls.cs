/*
 * SetupControls builds a temporary top toolbar in the VBA editor's command bars and fills it with
 * four buttons through AddButton, after first deleting any leftover controls tagged TW_TAG. It
 * stops early when no document is open or a bar named "ElviTia Tools" already exists. AddButton
 * stores each new button in the shared field CmdBarItem, so after the four calls that field holds
 * the last button, which is then handed to MenuEvent. Any failure ends in a message box that shows
 * the Err number and the step reached.
 */
using System;
using Microsoft.Office.Core;
using CodeLiner4;
using VBA = Microsoft.VisualBasic;

namespace CodeLiner4Word
{
    public partial class CWordEvents
    {
        public void SetupControls()
        {
            // The step reached, numbered as the labels of the Visual Basic SetupControls, for the error code.
            int iStep = 26;
            try
            {
                // With no document open, nothing is built, and a later call can still add the bar.
                if (WordApp.Documents.Count <= 0)
                {
                    return;
                }

                // Reading VBE is the first access that can fail when trust is off, and iStep is
                // still 26 here, which the catch relies on.
                CommandBars cbsTmp = modGlobalsWord.clWordApp.VBE.CommandBars;
                if (CommandBarExists(ref cbsTmp, "ElviTia Tools"))
                    return;

                iStep = 34;
                // Every control tagged TW_TAG is deleted one at a time until FindControl finds
                // none, so an earlier setup leaves no duplicate buttons.
                CommandBarControl CommandBarControl = cbsTmp.FindControl(Tag: TW_TAG);
                while (CommandBarControl != null)
                {
                    iStep = 36;
                    CommandBarControl.Delete();
                    iStep = 37;
                    CommandBarControl = cbsTmp.FindControl(Tag: TW_TAG);
                }

                iStep = 902;
                // Temporary, so it is rebuilt on later sessions.
                CommandBar cobTmp = cbsTmp.Add("ElviTia Tools", MsoBarPosition.msoBarTop, Temporary: true);
                cobTmp.Visible = true;

                iStep = 50;
                MenuEvent = new CVBETWCmdHandler_Word();
                CommandBarControls CmdBarControlsTW = cobTmp.Controls;
                iStep = 58;
                // The order of these calls matters, because CmdBarItem ends up holding the last
                // button added (the About button), and that button is the one wired up below.
                AddButton(CmdBarControlsTW, TW_BTN_CAPTION_ADD, 213);
                AddButton(CmdBarControlsTW, TW_BTN_CAPTION_REMOVE, 214);
                AddButton(CmdBarControlsTW, TW_BTN_CAPTION_OPTIONS, 611);
                AddButton(CmdBarControlsTW, TW_BTN_CAPTION_ABOUT, 49);

                iStep = 67;
                MenuEvent.clWordAppTmp = WordApp;
                MenuEvent.EvtHandler = (CommandBarButton)CmdBarItem;
            }
            catch (Exception ex)
            {
                // SetProjectError makes Err() reflect ex so that its Number can be read, and
                // ClearProjectError resets it afterwards.
                VBA.CompilerServices.ProjectData.SetProjectError(ex);
                // Error 6068 in the step that first reads VBE means trust access to VBA projects is off.
                if (VBA.Information.Err().Number == 6068 && iStep == 26)
                {
                    VBA.Interaction.MsgBox("Your Excel security may be too restrictive for VBA Line Numbers with CodeLiner." + VBA.Constants.vbCrLf +
                        "You must enable Trust Access to Visual Basic Projects before using VBA Line Numbers with CodeLiner." + VBA.Constants.vbCrLf + VBA.Constants.vbCrLf +
                        "Contact http://software-vendor.example" + VBA.Constants.vbCrLf +
                        "  or e-mail: support@software-vendor.example for further support.", VBA.MsgBoxStyle.Critical,
                        "VBA Line Numbers with CodeLiner by ElviTia Software");
                }
                else
                {
                    // For example, error 91 at step 50 shows "Error Code: V6.0-E91-L50".
                    VBA.Interaction.MsgBox("An error occurred while loading 'VBA Line Numbers with CodeLiner'." + VBA.Constants.vbCrLf +
                        "Please contact http://software-vendor.example" + VBA.Constants.vbCrLf +
                        "  or e-mail: support@software-vendor.example." + VBA.Constants.vbCrLf + VBA.Constants.vbCrLf +
                        "Error Code: V6.0-E" + VBA.Information.Err().Number +
                        "-L" + iStep, VBA.MsgBoxStyle.Critical, "VBA Line Numbers with CodeLiner");
                }
                VBA.CompilerServices.ProjectData.ClearProjectError();
            }
        }

        // Adds one button in icon style; where its FaceId fails, it gets caption style instead.
        private void AddButton(CommandBarControls CmdBarControlsTW, string sCaption, int iFaceId)
        {
            // Each call overwrites CmdBarItem.
            CmdBarItem = CmdBarControlsTW.Add(MsoControlType.msoControlButton);
            CmdBarItem.Style = MsoButtonStyle.msoButtonIcon;
            try
            {
                CmdBarItem.FaceId = iFaceId;
            }
            catch (Exception)
            {
                // The caption is still set below, so the button shows text instead of an icon.
                CmdBarItem.Style = MsoButtonStyle.msoButtonCaption;
            }
            CmdBarItem.Caption = sCaption;
            CmdBarItem.TooltipText = sCaption;
            // This tag is what lets SetupControls find and delete these buttons on a later setup.
            CmdBarItem.Tag = TW_TAG;
        }
    }
}
