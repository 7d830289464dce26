/*
 * Defines the AutoCAD commands that drive the action recorder's UI: starting and stopping a
 * recording, adding messages, user-input pauses and base points, and opening the manager and
 * viewer windows. Each command reads per-document recorder state from RecorderServices and the
 * current UI mode from UiServices, and checks that state before it acts. The static cursor badge
 * utility and the lazily loaded badge images are shared by all commands, so the recording badge
 * added by ACTRECORD is the same object that ACTSTOP and -ACTSTOP remove. ACTSTOP asks for the
 * name in a dialog, while -ACTSTOP asks on the command line and then offers an options loop. The
 * private helpers wrap Editor prompts and messages and go through the active document.
 */
using System;
using System.IO;
using Autodesk.AutoCAD.ApplicationServices;
using Autodesk.AutoCAD.DatabaseServices;
using Autodesk.AutoCAD.EditorInput;
using Autodesk.AutoCAD.Runtime;
using Autodesk.AutoCAD.MacroRecorder;
using Autodesk.AutoCAD.Internal;
using Autodesk.AutoCAD.Internal.PreviousInput;

namespace Autodesk.AutoCAD.MacroRecorderUi
{
	/// <summary>
	/// This class is used to define AutoCAD commands
	/// </summary>
	public class Commands
	{
		/// <summary>
		/// One static badge helper is used for every add and remove of a supplemental cursor image,
		/// so an image added by one command can be removed by another.
		/// </summary>
		private static Autodesk.AutoCAD.EditorInput.CursorBadgeUtilities m_CursorBadgeUtil = new CursorBadgeUtilities();
		/// <summary>
		/// The recording badge is converted from the resource bitmap the first time ACTRECORD
		/// starts a recording, then reused; ACTSTOP and -ACTSTOP pass this same instance to
		/// RemoveSupplementalCursorImage.
		/// </summary>
		private static Autodesk.AutoCAD.GraphicsInterface.ImageBGRA32 m_recordingCursor = null;
		/// <summary>
		/// The playback badge is loaded lazily by SetCursorBitmapWhilePlayingback and kept for the
		/// lifetime of the class.
		/// </summary>
		private static Autodesk.AutoCAD.GraphicsInterface.ImageBGRA32 m_playingbackCursor = null;
		/// <summary>
		/// Records whether the playback badge is currently added, so repeated set calls add it only
		/// once and a clear call removes only an image that was added.
		/// </summary>
		private static bool m_bHasSetPlayingbackCursor = false;

		/// <summary>
		/// Supplemental cursor images when playing back actions.
		/// </summary>
		/// <param name="bSet"></param>
		public static void SetCursorBitmapWhilePlayingback(bool bSet)
		{
			// The image is converted on the first call whatever bSet is, so even a first clear
			// call loads it.
			if (m_playingbackCursor == null)
			{
				m_playingbackCursor = Autodesk.AutoCAD.Internal.Utils.ConvertBitmapToAcGiImageBGRA32(Autodesk.AutoCAD.MacroRecorderUi.LocalResources.PlayingbackCursorIcon);
			}

			if (bSet)
			{
				// A second set while the badge is already shown returns here; for example set,
				// set, clear gives exactly one add and one remove.
				if (m_bHasSetPlayingbackCursor)
				{
					return;
				}

				m_bHasSetPlayingbackCursor = true;
				m_CursorBadgeUtil.AddSupplementalCursorImage(m_playingbackCursor, 0);
			}
			else
			{
				// The image is removed only if it was added; the flag is reset to false in either
				// case.
				if (m_bHasSetPlayingbackCursor)
				{
					m_CursorBadgeUtil.RemoveSupplementalCursorImage(m_playingbackCursor);
				}

				m_bHasSetPlayingbackCursor = false;
			}
		}

		/// <summary>
		/// Command group name shared by every CommandMethod attribute in this class.
		/// </summary>
		private const string kGroupName = "ACMR";

		/// <summary>
		/// Start an action recording
		/// </summary>
		[CommandMethod(kGroupName, /*MSG0*/"ACTRECORD", /*MSG0*/"ACTRECORD", CommandFlags.NoActionRecording, /*MSG0*/"ACTRECORD")]
		public static void ACTRECORD()
		{
			// Masks the recorder flags with DisabledActionRecorder; if that bit is set, the
			// command prints a message and stops before it checks the folder or the UI.
			if (RecorderFlags.None != (RecorderServices.Instance().RecorderFlags & RecorderFlags.DisabledActionRecorder))
			{
				WriteMessage("\n" + LocalResources.ACTRECORD_DISABLED);
				return;
			}

			// The ACTRECPATH system variable must name an existing folder; otherwise a task dialog
			// reports it and no recording starts.
			if (!Directory.Exists(Autodesk.AutoCAD.ApplicationServices.Application.GetSystemVariable("ACTRECPATH").ToString()))
			{
				RecorderServices.Instance().TaskDialogUtilities.UnableToAccessDefaultFolder(true);
				return;
			}

			IRecorderServices ars = RecorderServices.Instance();
			IDocumentData docData = RecorderServices.Instance().GetDocumentData();

			// Without UI document data there is no mode to check, so the method returns before the
			// cursor refresh and focus change at the end.
			UIDocData uiData = UiServices.Instance().GetDocData();
			if (null == uiData)
			{
				return;
			}

			// Only NotRunning starts a recording. Playback gets its own message, and every other
			// mode, such as one that is already recording, gets the generic not-permitted message.
			if (RecordingMode.NotRunning == uiData.Mode)
			{
				if (m_recordingCursor == null)
				{
					m_recordingCursor = Autodesk.AutoCAD.Internal.Utils.ConvertBitmapToAcGiImageBGRA32(Autodesk.AutoCAD.MacroRecorderUi.LocalResources.RecordingCursorIcon);
				}
				// The badge is shown before recording begins; the stop commands remove it.
				m_CursorBadgeUtil.AddSupplementalCursorImage(m_recordingCursor, 0);

				SeldaNorUtil.ShowRecorderPanel(RecordingMode.Recording);

				// A new macro node is created in the macro collection and handed to this
				// document's recorder as the target that recording fills.
				IMacroNode macro = ars.Macros.CreateNewMacro();
				docData.MacroRecorder.StartRecording(macro);
			}
			else if (RecordingMode.Playback == uiData.Mode)
			{
				WriteMessage("\n" + LocalResources.ACTRECORD_NOTPERMITTED_PLAYBACK);
			}
			else
			{
				WriteMessage("\n" + LocalResources.ACTRECORD_NOTPERMITTED);
			}

			// Runs after each of the three mode branches, but not after the early returns above.
			SeldaNorUtil.RefreshCursor();
			SeldaNorUtil.SetFocusToAcadMainFrame();
		}

		/// <summary>
		/// Stop an action recording
		/// </summary>
		[CommandMethod(kGroupName, /*MSG0*/"ACTSTOP", /*MSG0*/"ACTSTOP", CommandFlags.Transparent | CommandFlags.NoActionRecording, /*MSG0*/"ACTSTOP")]
		public static void ACTSTOP()
		{
			IRecorderServices ars = RecorderServices.Instance();
			IRecorder recorder = RecorderServices.Instance().GetDocumentData().MacroRecorder;
			// Stopping is only allowed while recording; the message shows the command's localized
			// name.
			if (false == recorder.IsRecording)
			{
				string localCmdName = CommandLineMonitorServices.Instance().GetLocalCommandName("ACTSTOP");
				WriteMessage("\n" + String.Format(LocalResources.COMMAND_NOTPERMITTED, localCmdName));
				return;
			}

			// The recording badge is removed before the recorder stops, so the cursor no longer
			// shows the badge once StopRecording runs.
			m_CursorBadgeUtil.RemoveSupplementalCursorImage(m_recordingCursor);
			recorder.StopRecording();
			// The root node of the finished recording is what gets saved, shown in the dialog, or
			// removed.
			IMacroNode rootNode = recorder.RootNode as IMacroNode;

			// When the name prompt is turned off, the macro is saved at once with flag 0; if that
			// save fails, control falls through to the dialog so the user can still name it.
			if (false == SeldaNorUtil.IsPromptForName())
			{
				// don't promt for name, save it ~MID[0001]
				if (ars.Macros.SaveMacro(rootNode, 0))
				{
					return;
				}
			}
			
			// The modal dialog's result decides whether the recording is kept or thrown away.
			ActionMacroDialog dialog = new ActionMacroDialog(rootNode);
			ActionMacroDialogResult macroDialogResult = dialog.ShowModalDialog();

			// On cancel, the macro is removed by its proxy's name and a removal event is fired so
			// that listeners of the macro collection can update.
			if (ActionMacroDialogResult.CancelMacro == macroDialogResult)
			{
				MacroProxy macroProxy = ars.Macros.GetProxy(rootNode);
				MacroProxyModifiedEventArgs resultEvent = new MacroProxyModifiedEventArgs(macroProxy, MacroProxyModifiedEventArgs.EventId.eRemoved);
				ars.Macros.RemoveMacro(macroProxy.Name, true);
				ars.Macros.FireMacroCollectionModified(ars.Macros, resultEvent);
			}
        }

		/// <summary>
		/// Stop an action recording
		/// </summary>
		[CommandMethod(kGroupName, /*MSG0*/"-ACTSTOP", /*MSG0*/"-ACTSTOP", CommandFlags.Transparent | CommandFlags.NoActionRecording, /*MSG0*/"-ACTSTOP")]
		public static void DASHACTSTOP()
		{
			IRecorderServices ars = RecorderServices.Instance();
			IRecorder recorder = RecorderServices.Instance().GetDocumentData().MacroRecorder;
			if (false == recorder.IsRecording)
			{
				string localCmdName = CommandLineMonitorServices.Instance().GetLocalCommandName("-ACTSTOP");
				WriteMessage("\n" + String.Format(LocalResources.COMMAND_NOTPERMITTED, localCmdName));
				return;
			}

			m_CursorBadgeUtil.RemoveSupplementalCursorImage(m_recordingCursor);
			recorder.StopRecording();

			IMacroNode rootNode = recorder.RootNode as IMacroNode;
			MacroProxy macroProxy = RecorderServices.Instance().Macros.GetProxy(rootNode);
			
			// Naming, saving and options all run only when the recorded root node has a proxy in
			// the macro collection.
			if (DebugUtil.Verify(null != macroProxy))
			{
				if (false == SeldaNorUtil.IsPromptForName())
				{
					// don't promt for name, save it ~MID[0001]
					if (ars.Macros.SaveMacro(rootNode, 0))
					{
						return;
					}
				}

				// prompt for macro name
				SaveMacroFlag flag = SaveMacroFlag.None;
				// The outer loop repeats until SaveMacro succeeds, so a failed save returns to the
				// name prompt.
				bool bDone = false;
				// Holds the proxy already registered under the typed name, if any; comparing it
				// with macroProxy tells the recording's own name apart from another macro's name.
				MacroProxy usedProxy = null;

				Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;
				// Captured once, so every repeat of the prompt offers the original generated name
				// as the default.
				string defMacroName = macroProxy.Name;
				do
				{
					bool bValid = false;
					string strRealNewName = macroProxy.Name;

					// The inner loop repeats the name prompt until the typed name's status is
					// accepted.
					while (false == bValid)
					{
						PromptStringOptions pso = new PromptStringOptions(LocalResources.ACTSTOP_SPECIFYNAME);
						pso.DefaultValue = defMacroName;
						PromptResult prompResult = ed.GetString(pso);

						// Any status other than OK, such as Escape, discards the whole recording:
						// the macro is removed and a removal event is fired before returning.
						if (PromptStatus.OK != prompResult.Status)
						{
							MacroProxyModifiedEventArgs resultEvent_e = new MacroProxyModifiedEventArgs(macroProxy, MacroProxyModifiedEventArgs.EventId.eRemoved);
							ars.Macros.RemoveMacro(macroProxy.Name, true);
							ars.Macros.FireMacroCollectionModified(ars.Macros, resultEvent_e);
							return;
						}

						strRealNewName = prompResult.StringResult;
						usedProxy = RecorderServices.Instance().Macros.GetProxy((prompResult.StringResult));
						MacroNameStatus macroNameStatus = ars.Macros.ValidateMacroName(prompResult.StringResult);

						// ValidName and ValidAndDefaultName are accepted at once. Empty,
						// InvalidCharacters and ConflictWithCommand show a dialog and prompt
						// again. The remaining cases depend on which macro owns the name.
						switch (macroNameStatus)
						{
							case MacroNameStatus.ValidName:
								bValid = true;
								break;

							case MacroNameStatus.ValidAndDefaultName:
								bValid = true;
								break;

							case MacroNameStatus.Empty:
							case MacroNameStatus.InvalidCharacters:
								RecorderServices.Instance().TaskDialogUtilities.InvalidName(false, null, macroNameStatus);
								break;

							case MacroNameStatus.Reserved:
								// A reserved name that belongs to this recording, for example the
								// default accepted by pressing Enter, is accepted unchanged.
								if (usedProxy == macroProxy)
								{
									bValid = true;
								}
								else
								{
									// Only an Ok answer, for a name that the collection reports as
									// existing and whose macro is not read-only, marks the save as
									// ReplaceExisting; any other answer prompts again.
									TaskDialogUtil.NameAlreadyExistsChoice answer = RecorderServices.Instance().TaskDialogUtilities.NameAlreadyExists(false, null, null);

									if ((TaskDialogUtil.NameAlreadyExistsChoice.Cancel != answer)
											&& (TaskDialogUtil.NameAlreadyExistsChoice.Ok == answer)
											&& DebugUtil.Verify(ars.Macros.HasMacro(prompResult.StringResult))
											&& (!usedProxy.ReadOnly))
									{
										flag = SaveMacroFlag.ReplaceExisting;
										bValid = true;
									}
								}

								break;

							case MacroNameStatus.ConflictWithCommand:
								RecorderServices.Instance().TaskDialogUtilities.ConflictWithCommandName(false, null);
								break;

							// A name that belongs to a macro being played back shows an error, and
							// the user is prompted again.
							case MacroNameStatus.MacroIsInPlaybackMode:
								if (DebugUtil.Verify(null != usedProxy))
								{
									RecorderServices.Instance().TaskDialogUtilities.Error(false, string.Format(LocalResources.ACTMACRO_INPLAYBACK, prompResult.StringResult));
								}
								break;

                            case MacroNameStatus.MacroIsReadOnly:
								// The recording's own name, compared without regard to case, is
								// accepted; any other read-only name shows the playback error text
								// and prompts again.
								if (string.Compare(macroProxy.Name, prompResult.StringResult, StringComparison.OrdinalIgnoreCase) == 0)
								{
									bValid = true;
								}
								else
								{
									if (DebugUtil.Verify(null != usedProxy))
									{
										RecorderServices.Instance().TaskDialogUtilities.Error(false, string.Format(LocalResources.ACTMACRO_INPLAYBACK, prompResult.StringResult));
									}
								}
								break;

							// Any other status saves the root node with flag 0 and prints the
							// invalid-name message, but bValid stays false, so the prompt repeats.
							default:
								ars.Macros.SaveMacro(rootNode, 0);
								WriteMessage(LocalResources.ACTMESSAGE_INVALIDNAME + "\n");
								break;
						}
					}

					// save macro or save as macro
					if (macroProxy != usedProxy && SaveMacroFlag.ReplaceExisting == flag)
					{
						// When replacing another macro whose proxy is read-only, the command ends
						// without saving.
						if (usedProxy.ReadOnly)
						{
							return;
						}

						// The existing macro with the chosen name is removed before this recording
						// takes that name.
						ars.Macros.RemoveMacro(usedProxy.Name, false);
					}

					// rename the new name
					macroProxy.Name = strRealNewName;
					// The proxy was renamed just above, and it is saved with ReplaceExisting or
					// None; a failed save returns to the name prompt.
					if(ars.Macros.SaveMacro(macroProxy.Macro, flag))
					{
						bDone = true;
					}
				} while (false == bDone);

				// recording options
				IMacroNode newMacro = macroProxy.Macro;
				// The options loop runs until the keyword prompt returns Exit or Cancel.
				string uiCommandOption = "";
				do
				{
					// Offers the keywords Description, Setting and Exit, with Exit as the default;
					// PromptForKeywords maps a cancelled prompt to the literal "Cancel", which
					// also ends the loop.
					uiCommandOption = PromptForKeywords(LocalResources.ACTSTOP_OPTION, "Description Setting Exit", "Exit");
					if("Description" == uiCommandOption)
					{
						PromptStringOptions pso = new PromptStringOptions(LocalResources.ACTSTOP_OPTION_DESCRIPTION);
						pso.AllowSpaces = true;
						PromptResult getStringResult = ed.GetString(pso);

						// A cancelled description prompt goes back to the options prompt and
						// leaves the current description as it was.
						if (PromptStatus.OK != getStringResult.Status)
						{
							continue;
						}

						newMacro.MacroDescription = getStringResult.StringResult;
					}
					else if ("Setting" == uiCommandOption)
					{
                        // Three yes/no questions are chained, each using the macro's current
                        // setting as its default; Cancel at any step skips the later questions,
                        // and answers already given stay applied.
                        YesNoCancelResult result = PromptForYesNo(LocalResources.ACTSTOP_SETTING_S1, newMacro.RestoreViewAtInput ? YesNoCancelResult.Yes : YesNoCancelResult.No);
                        if (YesNoCancelResult.Cancel != result)
						{
							newMacro.RestoreViewAtInput = YesNoCancelResult.Yes == result;

							result = PromptForYesNo(LocalResources.ACTSTOP_SETTING_S2, newMacro.RestoreViewAfterPlayback ? YesNoCancelResult.Yes : YesNoCancelResult.No);
							if(YesNoCancelResult.Cancel != result)
							{
								newMacro.RestoreViewAfterPlayback = YesNoCancelResult.Yes == result;

								result = PromptForYesNo(LocalResources.ACTSTOP_SETTING_S3, newMacro.CheckInconsistency ? YesNoCancelResult.Yes : YesNoCancelResult.No);
								if(YesNoCancelResult.Cancel != result)
								{
									newMacro.CheckInconsistency = (YesNoCancelResult.Yes == result);
								}
							}
						}
					}
				} while(string.Compare(uiCommandOption, "Exit", StringComparison.Ordinal) != 0 && string.Compare(uiCommandOption, "Cancel", StringComparison.Ordinal) != 0);

				//save macro options
				ars.Macros.SaveMacro(newMacro, SaveMacroFlag.SaveOptions);
                // After the options are saved with the SaveOptions flag, the UI display state is
                // set to the finished macro.
                UiServices.Instance().SetDisplayState(newMacro);
			}
        }

        /// <summary>
        /// Dialog form: while recording, a modal message window is shown over the AutoCAD main
        /// window, and a message node is added only when the window reports valid content; outside
        /// recording it prints the not-permitted message.
        /// </summary>
        [CommandMethod(kGroupName, /*MSG0*/"ACTUSERMESSAGE", /*MSG0*/"ACTUSERMESSAGE", CommandFlags.Transparent | CommandFlags.NoActionRecording, /*MSG0*/"ACTUSERMESSAGE")]
		public static void ACTUSERMESSAGE()
		{
			RecorderServices ars = RecorderServices.Instance();
			IRecorderServices irs = RecorderServices.Instance();
			IDocumentData docData = irs.GetDocumentData();
			IRecorder recorder = docData.MacroRecorder;
			if (recorder.IsRecording)
			{
				MessageWindow messageWindow = new MessageWindow();
				IntPtr intPtr = Autodesk.AutoCAD.ApplicationServices.Application.MainWindow.Handle;
				Autodesk.AutoCAD.ApplicationServices.Application.ShowModalWindow(intPtr, messageWindow, true);

				if (messageWindow.IsValidContent)
				{
					SeldaNorUtil.AddMessageNode(messageWindow.contentText.Text);
				}
			}
			else
			{
				string localCmdName = CommandLineMonitorServices.Instance().GetLocalCommandName("ACTUSERMESSAGE");
				WriteMessage("\n" + String.Format(LocalResources.COMMAND_NOTPERMITTED, localCmdName));
				return;
			}

		}

		/// <summary>
		/// Command-line form: the prompt allows spaces. Cancel, any other status, or an empty
		/// string adds no node; only non-empty OK text becomes a message node.
		/// </summary>
		[CommandMethod(kGroupName, /*MSG0*/"-ACTUSERMESSAGE", /*MSG0*/"-ACTUSERMESSAGE", CommandFlags.Transparent | CommandFlags.NoActionRecording, /*MSG0*/"-ACTUSERMESSAGE")]
		public static void DASHACTUSERMESSAGE()
		{
			RecorderServices ars = RecorderServices.Instance();
			IRecorderServices irs = RecorderServices.Instance();
			IDocumentData docData = irs.GetDocumentData();
			IRecorder recorder = docData.MacroRecorder;
			if (recorder.IsRecording)
			{
				Editor ed = Application.DocumentManager.MdiActiveDocument.Editor;
				PromptStringOptions pso = new PromptStringOptions(LocalResources.ACTUSERMESSAGE_INSERTMESSAGEOPT);
				pso.AllowSpaces = true;
				PromptResult getStringResult = ed.GetString(pso);
				switch (getStringResult.Status)
				{
					case PromptStatus.Cancel:
						break;
					case PromptStatus.OK:
						if(string.IsNullOrEmpty(getStringResult.StringResult))
						{
							return;
						}
						SeldaNorUtil.AddMessageNode(getStringResult.StringResult);
						break;
					default:
						break;
				}

			}
			else
			{
				string localCmdName = CommandLineMonitorServices.Instance().GetLocalCommandName("-ACTUSERMESSAGE");
				WriteMessage("\n" + String.Format(LocalResources.COMMAND_NOTPERMITTED, localCmdName));
			}

		}

		/// <summary>
		/// Pause an action recording when next action is recorded, or pause an action playback on next node.
		/// </summary>
		[CommandMethod(kGroupName, /*MSG0*/"ACTUSERINPUT", /*MSG0*/"ACTUSERINPUT", CommandFlags.Transparent | CommandFlags.NoActionRecording, /*MSG0*/"ACTUSERINPUT")]
		public static void ACTUSERINPUT()
		{
			// With no active document the command returns silently.
			Document doc = Application.DocumentManager.MdiActiveDocument;
			if (null == doc)
			{
				return;
			}

			IRecorder recorder = RecorderServices.Instance().GetDocumentData().MacroRecorder;

			if (false == recorder.IsRecording)
			{
				string localCmdName = CommandLineMonitorServices.Instance().GetLocalCommandName("ACTUSERINPUT");
				WriteMessage("\n" + String.Format(LocalResources.COMMAND_NOTPERMITTED, localCmdName));
				return;
			}

			// If the next recorded node is already set to pause, a repeated call does nothing and
			// prints nothing.
			if (recorder.PauseNextRecordedNode)
			{
				return;
			}

			CommandLineMonitorServices cmdLineMonitor = CommandLineMonitorServices.Instance();
			// The command is accepted only when the current command is transparent; otherwise it
			// prints the invalid-subprompt message and sets nothing.
			if (false == cmdLineMonitor.IsCurrentCommandTransparent())
			{
				WriteMessage("\n" + LocalResources.ACTUSERINPUT_INVALID_SUBPROMPT);
				return;
			}

			// A command line monitor must exist for this document before the pause flag is set.
			if (false == DebugUtil.Verify(null != cmdLineMonitor.GetCommandLineMonitor(doc)))
			{
				return;
			}

			// The pause flag is set first, then the state change is fired so the user-input button
			// state can follow it.
			recorder.PauseNextRecordedNode = true;
			UiServices.Instance().FireStateChanged(StateChangeEvent.UserInputButtonChanged);

			WriteMessage("\n" + LocalResources.ACTUSERINPUT_PAUSEATPLAYBACK);
		}


		/// <summary>
		/// ACTMANAGER only opens the macro manager.
		/// </summary>
		[CommandMethod(kGroupName, /*MSG0*/"ACTMANAGER", /*MSG0*/"ACTMANAGER", CommandFlags.Transparent | CommandFlags.NoActionRecording, /*MSG0*/"ACTMANAGER")]
		public static void ACTMANAGER()
		{
			MacroManagerDialog.ManageActionMacros();
		}

		/// <summary>
		/// Record a location which repersents base point in current drawing view.
		/// </summary>
		[CommandMethod(kGroupName, /*MSG0*/"ACTBASEPOINT", /*MSG0*/"ACTBASEPOINT", CommandFlags.NoActionRecording, /*MSG0*/"ACTBASEPOINT")]
		public static void ACTBASEPOINT()
		{
			// While recording, a base point node is added to the recording; otherwise one is
			// inserted into a saved macro at the node selected in the tree.
			IRecorder recorder = RecorderServices.Instance().GetDocumentData().MacroRecorder;
			if (recorder.IsRecording)
			{
				DebugUtil.Verify(PromptStatus.Error != ActRecordBasePoint());
				return;
			}

			// Switching documents is disabled and the recorder UI is locked while the point is
			// picked, then both are restored in reverse order.
			Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.DocumentActivationEnabled = false;
			SeldaNorUtil.LockActionRecorderUi();

			PromptStatus status = ActInsertBasePoint();

			SeldaNorUtil.UnlockActionRecorderUi();

			Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.DocumentActivationEnabled = true;

			// Only None, which means no suitable node is selected, prints a message; Cancel,
			// Error, Other and OK finish silently.
			switch (status)
			{
				case PromptStatus.None:
					WriteMessage("\n" + LocalResources.ACTBASEPOINT_REQUIRE_SELECTED_NODE);
					break;

				case PromptStatus.Cancel:
					break;

				default:
					break;
			}
		}

		// record base point
		private static PromptStatus ActRecordBasePoint()
		{
			// Error is returned only when the recorder is not recording or there is no active
			// document.
			IRecorder recorder = RecorderServices.Instance().GetDocumentData().MacroRecorder;
			if (false == DebugUtil.Verify(recorder.IsRecording))
			{
				return PromptStatus.Error;
			}

			Document doc = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument;
			if (DebugUtil.Verify(null != doc))
			{
				Editor ed = doc.Editor;
				PromptPointOptions ppo = new PromptPointOptions(Autodesk.AutoCAD.MacroRecorder.LocalResources.SPECIFY_BASE_POINT);
				PromptPointResult pr;

				// The point prompt repeats for any status other than OK or Cancel; Cancel ends the
				// method at once.
				while (true)
				{
					pr = ed.GetPoint(ppo);

					PromptStatus status = pr.Status;
					switch (status)
					{
						case PromptStatus.Cancel:
							return PromptStatus.Cancel;

						case PromptStatus.OK:
							break;

						default:
							continue;

					}

					break;
				}

				if (false == DebugUtil.Verify(true))
				{
					return PromptStatus.Error;
				}

				// Recording is checked again after the prompt; if it is no longer recording,
				// Cancel is returned and no node is added.
				if (false == recorder.IsRecording)
				{
					return PromptStatus.Cancel;
				}

				// LASTPOINT is set to the picked point before the base point node is appended.
				Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("LASTPOINT", pr.Value);
				Util.AddBasePointNode(pr.Value);

                return PromptStatus.OK;
			}

			return PromptStatus.Error;
		}

		// insert base point
		private static PromptStatus ActInsertBasePoint()
		{
			// Inserting is allowed only when no recording or playback is running; otherwise Error
			// is returned.
			UIDocData uiData = UiServices.Instance().GetDocData();
			if (null == uiData || RecordingMode.NotRunning != uiData.Mode)
			{
				return PromptStatus.Error;
			}

			// Each missing piece of the selection returns None, whether it is the tree panel, the
			// display state, the selected node, its CanInsertBasePoint permission or its INode;
			// ACTBASEPOINT reports None as needing a selected node.
			if (null == UiServices.Instance().TreePanel)
			{
				return PromptStatus.None;
			}

			if (null == uiData.DisplayState || null == uiData.DisplayState.SelectedNode)
			{
				return PromptStatus.None;
			}

			if (false == uiData.DisplayState.SelectedNode.CanInsertBasePoint)
			{
				return PromptStatus.None;
			}

			INode node = uiData.DisplayState.SelectedNode.INode;
			if (null == node)
			{
				return PromptStatus.None;
			}

			Document doc = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument;
			if (false == DebugUtil.Verify(null != doc))
			{
				return PromptStatus.Error;
			}

			Editor ed = doc.Editor;
			PromptPointOptions ppo = new PromptPointOptions(Autodesk.AutoCAD.MacroRecorder.LocalResources.SPECIFY_BASE_POINT);
			PromptPointResult pr;

			while (true)
			{
				// Cancel ends the method, and any other non-OK status prompts again.
				pr = ed.GetPoint(ppo);
				if (PromptStatus.Cancel == pr.Status)
				{
					return PromptStatus.Cancel;
				}
				else if (PromptStatus.OK != pr.Status)
				{
					continue;
				}

				break;
			}

			DebugUtil.Verify(PromptStatus.OK == pr.Status);

			DebugUtil.Verify(true);

			// The selected node's root must be a macro whose name is still in the collection;
			// otherwise Other is returned and nothing is inserted.
			IMacroNode macro = Util.GetRootNode(node) as IMacroNode;
			if (null == macro)
			{
				return PromptStatus.Other;
			}

			if (false == UiServices.Instance().RecorderServices.Macros.MacroNames.Contains(macro.Name))
			{
				return PromptStatus.Other;
			}

			Autodesk.AutoCAD.ApplicationServices.Application.SetSystemVariable("LASTPOINT", pr.Value);

			// A node with a parent gets the base point at its own index among its siblings; for
			// example, a node at index 3 gives insertPosition 3 under its parent. A node without a
			// parent becomes the parent itself, with position 0.
			int insertPosition = 0;
			INode parent = node;
			if (null != node.Parent)
			{
				parent = node.Parent;
				insertPosition = parent.Children.IndexOf(node);
			}

			Util.InsertBasePointNode(pr.Value, parent, insertPosition);
			// The edited macro is saved with the SaveOptions flag.
			RecorderServices.Instance().Macros.SaveMacro(macro, SaveMacroFlag.SaveOptions);
            return PromptStatus.OK;
		}

		/// <summary>
		/// Asks a Yes/No keyword question with def as the default. Yes and No are matched exactly,
		/// Cancel maps to Cancel, and any other status returns def; passing Cancel as def throws.
		/// </summary>
		private static YesNoCancelResult PromptForYesNo(string question, YesNoCancelResult def)
		{
			Document doc = Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument;
			if (null == doc)
			{
				throw new InvalidOperationException("No Document");
			}
			Editor ed = doc.Editor;

			// The empty message is replaced by SetMessageAndKeywords on the next line.
			PromptKeywordOptions pko = new PromptKeywordOptions("");
			pko.SetMessageAndKeywords(question, "Yes No");

			if (YesNoCancelResult.No == def)
			{
				pko.Keywords.Default = "No";
			}
			else if (YesNoCancelResult.Yes == def)
			{
				pko.Keywords.Default = "Yes";
			}
			else
			{
				throw new InvalidOperationException("Invalid Parameter");
			}

			PromptResult kwResult = ed.GetKeywords(pko);
			if (PromptStatus.OK == kwResult.Status)
			{
				if (0 == string.Compare(kwResult.StringResult, "Yes", StringComparison.Ordinal))
				{
					return YesNoCancelResult.Yes;
				}
				else if (0 == string.Compare(kwResult.StringResult, "No", StringComparison.Ordinal))
				{
					return YesNoCancelResult.No;
				}
			}
			else if (PromptStatus.Cancel == kwResult.Status)
			{
				return YesNoCancelResult.Cancel;
			}

			return def;
        }

        /// <summary>
        /// Any exception from setting the keywords, the default or the prompt itself becomes an
        /// InvalidOperationException. OK returns the chosen keyword, Cancel returns the literal
        /// "Cancel", and any other status returns the default keyword.
        /// </summary>
        private static string PromptForKeywords(string question, string keywords, string defKeywrod)
        {
            Document doc = Application.DocumentManager.MdiActiveDocument;
            if (null == doc)
            {
                throw new InvalidOperationException("No Document");
            }

            Editor ed = doc.Editor;
            PromptKeywordOptions pko = new PromptKeywordOptions("");
            PromptResult kwResult;
            try
            {
                pko.SetMessageAndKeywords(question, keywords);
                pko.Keywords.Default = defKeywrod;

                kwResult = ed.GetKeywords(pko);
            }
            catch
            {
                throw new InvalidOperationException("Invalid keywords Parameter");
            }

            if (PromptStatus.OK == kwResult.Status)
            {
                return kwResult.StringResult;
            }
            else if (PromptStatus.Cancel == kwResult.Status)
            {
                return "Cancel";
            }

            return defKeywrod;
        }

        /// <summary>
        /// The message is dropped silently when no document is active; items are passed through to
        /// Editor.WriteMessage as format arguments.
        /// </summary>
        private static void WriteMessage(string message, params Object[] items)
		{
			if (null == Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument)
			{
				return;
			}
			Autodesk.AutoCAD.ApplicationServices.Application.DocumentManager.MdiActiveDocument.Editor.WriteMessage(message, items);
		}

        /// <summary>
        /// ACTVIEWER only toggles the modeless recorder window.
        /// </summary>
        [CommandMethod(kGroupName, /*MSG0*/"ACTVIEWER", /*MSG0*/"ACTVIEWER", CommandFlags.Transparent | CommandFlags.NoActionRecording, /*MSG0*/"ACTVIEWER")]
        public static void ACTVIEWER()
        {
            RecorderModalessWindow.Instance().ToggleWindow();
        }

        /// <summary>The selection node that the reselect command (_ACMRRESELECT) selects again.</summary>
        internal static ISelectObjectsNode ReselectNode { get; set; }
    }
}
