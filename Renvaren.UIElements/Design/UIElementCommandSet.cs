/*
 * Replaces several standard designer menu commands (lock controls, bring to front, send to back
 * and paste) with wrappers that add handling for UI element components while keeping the commands
 * they displaced. Each nested wrapper takes the existing command's CommandID in the menu command
 * service when it is constructed and puts the old command back when removed, so the host's own
 * behavior stays reachable through InvokeBaseCommand. Selection changes recompute a flag saying
 * whether every selected component is a Control or has a UIElementDesigner, then ask every wrapper
 * to refresh its status, and the status handlers read that flag. Z-order and paste run inside
 * designer transactions and finish by resynchronizing the behavior service's selection. A
 * reference count decides when Dispose really restores the original commands.
 */
namespace Renvaren.UIElements.Design {
	using System;
	using System.ComponentModel;
	using System.ComponentModel.Design;
	using System.Windows.Forms;
	using System.Windows.Forms.Design;
	using System.Windows.Forms.Design.Behavior;
	using System.Collections;
	using System.Collections.Generic;
	using System.Data;
	using System.Drawing;
	using System.Reflection;
    using Renvaren.UIElements.Controls.Design;


    //===========================================
	//===========================================
    public class UIElementCommandSet : IDisposable {
        //===========================================
		//===========================================
        class UIElementCommand : MenuCommand {
            //===========================================
		    //===========================================
            MenuCommand m_oldCommand = null;
            /// <summary>
            /// Click handler passed to the base MenuCommand; when null, Invoke falls through to the
            /// displaced command instead.
            /// </summary>
            EventHandler m_invokeHandler;
            /// <summary>
            /// Optional status callback run by UpdateStatus; its presence also lets OleStatus set
            /// an extra bit.
            /// </summary>
            EventHandler m_statusHandler;
            //===========================================
		    //===========================================
            public UIElementCommand(EventHandler handler, EventHandler statusHandler, CommandID commandID, IMenuCommandService menuService) : base(handler,commandID) {
                m_invokeHandler = handler;
                m_statusHandler = statusHandler;
                // The lookup and swap happen in the constructor, so creating the wrapper is itself
                // the registration; the displaced command is kept both for delegation and for
                // restoring it later.
                m_oldCommand = FindCommand(menuService, commandID);
                if (m_oldCommand != null) {
                    // Removing the old command first leaves the CommandID free for this wrapper to
                    // take its place.
                    menuService.RemoveCommand(m_oldCommand);
                }
                menuService.AddCommand(this);
            }
            //===========================================
		    //===========================================
			MenuCommand OldCommand {
				get { return m_oldCommand; }
			}
			//===========================================
			//===========================================
            public override void Invoke() {
                // With no handler of its own (the lock-controls wrapper is built that way) the
                // call goes straight to the displaced command; otherwise base.Invoke raises the
                // handler.
                if (m_invokeHandler != null) {
                    base.Invoke();
                }
                else {
                    InvokeBaseCommand();
                }
            }
            //===========================================
            //===========================================
            public void InvokeBaseCommand() {
                if (OldCommand != null) {
                    OldCommand.Invoke();
                }
            }
            //===========================================
            //===========================================
			public override bool Enabled {
                get {
				    // While a displaced command exists, the reported state mirrors it, so the
				    // setter only changes the value seen when there is none; the status handlers
				    // rely on this by setting false and reading it back.
				    return OldCommand == null ? base.Enabled : OldCommand.Enabled;
			    }
			    set {
                    base.Enabled = value;
			    }
		    }
            //===========================================
            //===========================================
		    public override int OleStatus {
                get {
				    int status = (OldCommand != null ? OldCommand.OleStatus : base.OleStatus);
				    // Starts from the displaced command's status when there is one, then sets the
				    // bit with value 2 only when a status handler exists and this wrapper's own
				    // base Enabled value is true.
				    if (m_statusHandler != null && base.Enabled) {
					    status |= 2;
				    }
				    return status;
			    }
		    }
            //===========================================
            //===========================================
			public void UpdateStatus() {
				if (m_statusHandler != null) {
					// Exceptions from the status handler are swallowed so one failing handler does
					// not stop OnUpdateCommandStatus from refreshing the remaining wrappers.
					try {
                        m_statusHandler(this, EventArgs.Empty);
					} catch {}
				}
			}
            //===========================================
            //===========================================
            public void Remove(IMenuCommandService menuService) {
                // This wrapper is removed first; the displaced command is re-added only if nothing
                // else has claimed its CommandID in the meantime.
                menuService.RemoveCommand(this);
                try {
                    if (m_oldCommand != null && FindCommand(menuService, m_oldCommand.CommandID) == null) {
                        menuService.AddCommand(m_oldCommand);
                    }
                    // If AddCommand throws ArgumentException, the catch skips this line, so
                    // m_oldCommand stays set.
                    m_oldCommand = null;
                } catch(ArgumentException) {
                }
            }
            //===========================================
            //===========================================
            MenuCommand FindCommand(IMenuCommandService menuService, CommandID commandID) {
                // A failed lookup is retried once; an exception from the second attempt propagates
                // to the caller.
                try {
                    return menuService.FindCommand(commandID);
                } catch {
                    return menuService.FindCommand(commandID);
                }
            }
        }
		//===========================================
		//===========================================
		ISite m_site;
		IMenuCommandService m_menuService;
        ISelectionService m_selectionService;
        /// <summary>
        /// Holds four wrappers in constructor order; stays null when no menu command service was
        /// found.
        /// </summary>
        UIElementCommand[] m_commandSet;
		/// <summary>
		/// True when every selected component is a Control or has a UIElementDesigner; recomputed
		/// on each selection change and read by the status handlers.
		/// </summary>
		bool m_controlsAndElementsOnlySelection = false;
		/// <summary>
		/// Starts at one for the creator; each AddRef needs a matching Dispose before cleanup runs.
		/// </summary>
		int m_refCount = 1;
        //==============================================
		//==============================================
		public UIElementCommandSet(ISite site) {
			m_site = site;
			// Subscribing here makes selection changes drive the status updates until the last
			// Dispose unsubscribes.
			m_selectionService = GetService(typeof(ISelectionService)) as ISelectionService;
			if (m_selectionService != null) {
				m_selectionService.SelectionChanged += new EventHandler(OnSelectionChanged);
			}
			m_menuService = GetService(typeof(IMenuCommandService)) as IMenuCommandService;
			if (m_menuService != null) {
				// Lock controls gets only a status handler, so clicking it still runs the
				// displaced command; paste gets only a click handler, so its status comes entirely
				// from the displaced command.
				m_commandSet = new UIElementCommand[] {
					new UIElementCommand(null, new EventHandler(OnStatusLockControls), StandardCommands.LockControls, m_menuService),
					new UIElementCommand(new EventHandler(OnMenuZOrder), new EventHandler(OnStatusZOrder), StandardCommands.BringToFront, m_menuService),
					new UIElementCommand(new EventHandler(OnMenuZOrder), new EventHandler(OnStatusZOrder), StandardCommands.SendToBack, m_menuService),
					new UIElementCommand(new EventHandler(OnMenuPaste), null, StandardCommands.Paste, m_menuService),
				};
			}
		}

        #region Public methods

		//===========================================
		//===========================================
        public void AddRef() {
            m_refCount ++;
        }
		//===========================================
		//===========================================
        public void Dispose() {
            // The count never goes below zero; cleanup runs when it reaches zero, so after one
            // AddRef it is the second Dispose call that restores the commands.
            if (m_refCount > 0) {
                m_refCount --;
            }
            if (m_refCount == 0) {
			    if (m_selectionService != null) {
				    // A new delegate for the same method and target compares equal, so this
				    // unsubscribes the handler added in the constructor.
				    m_selectionService.SelectionChanged -= new EventHandler(OnSelectionChanged);
			    }
			    this.m_selectionService = null;
			    // restore original commands
			    if (m_menuService != null) {
  				    for (int i = 0; i < m_commandSet.Length; i++) {
					    UIElementCommand command = m_commandSet[i];
					    if (command != null) {
						    // Each wrapper removes itself and restores the command it displaced.
						    command.Remove(m_menuService);
					    }
				    }
			    }
                IDesignerHost host = (IDesignerHost)GetService(typeof(IDesignerHost));
                if (host != null) {
                    IServiceContainer container = host.RootComponent.Site as IServiceContainer;
                    if (container != null) {
                        // Removes the instance registered under this type on the root component's
                        // site; passing true also removes it from parent service containers.
                        container.RemoveService(typeof(UIElementCommandSet), true);
                    }
                }
            }
        }
        #endregion

        #region Protected methods

		//===========================================
		//===========================================
		protected virtual object GetService(Type serviceType) {
			// Services are resolved through the site given at construction; with no site the
			// lookup yields null and the dependent steps are skipped.
			return m_site == null ? null : m_site.GetService(serviceType);
		}
		//===========================================
		//===========================================
		protected void OnSelectionChanged(object sender, EventArgs e) {
			if (m_selectionService != null) {
				int selectionCount = m_selectionService.SelectionCount;
				IDesignerHost host = (IDesignerHost)GetService(typeof(IDesignerHost));
				if (selectionCount > 0 && host != null) {
					object root = host.RootComponent;
					// When the root component is part of the selection the count is treated as
					// zero, so the loop below is skipped and the flag stays true.
					if (root != null && m_selectionService.GetComponentSelected(root)) {
						selectionCount = 0;
					}
				}
				object primaryObj = m_selectionService.PrimarySelection;
				// Defaults to true, so an empty selection also counts as controls-and-elements
				// only.
				m_controlsAndElementsOnlySelection = true;
				if (selectionCount > 0) {
					foreach (object obj in m_selectionService.GetSelectedComponents()) {
						UIElementDesigner designer = null;
						if (host != null && obj is IComponent) {
							designer = host.GetDesigner((IComponent)obj) as UIElementDesigner;
						}
						// One component that is neither a Control nor designed by a
						// UIElementDesigner clears the flag; later items cannot set it back.
						if (!(obj is Control) && designer == null) {
							m_controlsAndElementsOnlySelection = false;
						}
					}
				}
                // Status is refreshed only after the flag is final, because the handlers read it.
                OnUpdateCommandStatus();
			}
		}
		//===========================================
		//===========================================
		protected void OnUpdateCommandStatus() {
			for (int i = 0; i < m_commandSet.Length; i++) {
				// Handlers receive the wrapper as sender, which is how each one knows which
				// command to enable.
				m_commandSet[i].UpdateStatus();
			}
		}
		//===========================================
		//===========================================
		protected virtual void OnStatusLockControls(object sender, EventArgs e) {
			UIElementCommand command = sender as UIElementCommand;
			if (command == null) return;

            command.Enabled = false;
			// Setting false and reading it back shows whether a displaced command exists and is
			// enabled: if so, the getter still returns true and the host's state wins; otherwise
			// the local value follows the selection flag.
			if (!command.Enabled) {
                command.Enabled = m_controlsAndElementsOnlySelection;
			}
		}
        //===========================================
		//===========================================
		protected virtual void OnStatusZOrder(object sender, EventArgs e) {
			UIElementCommand command = sender as UIElementCommand;
			if (command == null) return;

			command.Enabled = false;
			IDesignerHost host = (IDesignerHost)GetService(typeof(IDesignerHost));
			// The command stays disabled when there is no designer host.
			if (host != null && !command.Enabled) {
				ComponentCollection components = host.Container.Components;
				object root = host.RootComponent;
				bool rootSelected = false;
				// Needs more than two components in the container and a controls-and-elements-only
				// selection; otherwise the command ends up disabled.
				if (components != null && components.Count > 2 && m_controlsAndElementsOnlySelection) {
					if (m_selectionService == null) return;
					ICollection selectedComponents = m_selectionService.GetSelectedComponents();
					foreach(object component in selectedComponents) {
						// Reaching the root stops the scan with false, even if an eligible element
						// came before it, so the order of the selected collection matters.
						if (component == root) {
							rootSelected = false;
							break;
						}
						IComponent comp = component as IComponent;
						if (comp != null) {
							UIElementDesigner designer = host.GetDesigner(comp) as UIElementDesigner;
							// An element qualifies when it has a UIElementDesigner and is not
							// inherited read-only; one such element is enough.
							if (designer != null && !TypeDescriptor.GetAttributes(comp)[typeof(InheritanceAttribute)].Equals(InheritanceAttribute.InheritedReadOnly)) {
								rootSelected = true;
							}
						}
					}
				}
				// The result of the scan becomes the wrapper's enabled state.
				command.Enabled = rootSelected;
			}
		}
		//===========================================
		//===========================================
		protected virtual void OnMenuZOrder(object sender, EventArgs e) {
			UIElementCommand command = sender as UIElementCommand;
			if (command == null) return;

            #region this should not be neccessary but let's asume design hosts may not react to the UIElementCommandSet commands
			// Without a selection service the reordering is skipped and only the displaced command
			// runs.
			if (m_selectionService != null) {
				Cursor oldCursor = Cursor.Current;
				try {
					IDesignerHost host = GetService(typeof(IDesignerHost)) as IDesignerHost;
					IComponentChangeService changeService = GetService(typeof(IComponentChangeService)) as IComponentChangeService;
					if (host != null && changeService != null) {
						Cursor.Current = Cursors.WaitCursor;
						DesignerTransaction trans = null;

						 // for transaction end
						List<IComponent> changeList = new List<IComponent>();
						// for suspend layouts
						List<Control> suspendList = new List<Control>();
						List<UIElementDesigner> designerList = new List<UIElementDesigner>();
						try {
							ICollection collection = m_selectionService.GetSelectedComponents();
							object[] components = new object[collection.Count];
							// Copying to an array fixes the set before any designer call changes
							// the selection or the layout.
							collection.CopyTo(components, 0);
							if (components.Length > 0) {
								// One transaction wraps all changes; none is opened when nothing
								// is selected, and the finally block checks for null before
								// committing.
								trans = host.CreateTransaction(command.CommandID == StandardCommands.BringToFront ? "UIElementCommandSetBringToFront" : "UIElementCommandSetSendToBack");
								for (int i = 0; i < components.Length; i++) {
									IComponent component = components[i] as IComponent;
									if (component != null) {
										UIElementDesigner designer = host.GetDesigner(component) as UIElementDesigner;
										if (designer != null) {
											designerList.Add(designer);
											IComponent parent = designer.ParentElement;
											// An element with no parent element is parented by its
											// element container control; a parent in a nested
											// container is replaced by that container's owner.
											if (parent == null) {
												parent = designer.ElementContainer;
											}
											else {
												INestedSite nestedSite = parent.Site as INestedSite;
												if (nestedSite != null) {
													INestedContainer nestedContainer = nestedSite.Container as INestedContainer;
													if (nestedContainer != null) {
														parent = nestedContainer.Owner;
													}
												}
											}
											if (parent != null) {
												try {
													// Only parents with a Children property are
													// announced as changing and remembered, so the
													// finally block can send the matching changed
													// notification.
													PropertyDescriptor property = TypeDescriptor.GetProperties(parent)["Children"];
													if (property != null) {
														changeList.Add(parent);
														changeService.OnComponentChanging(parent, property);
													}
												}
												catch (CheckoutException ex) {
													// A canceled checkout cancels the transaction and
													// returns without reordering or running the
													// displaced command, though the finally blocks still
													// resync the selection and restore the cursor; any
													// other checkout failure propagates.
													if (ex != CheckoutException.Canceled) {
														throw;
													}
													if (trans != null) {
														trans.Cancel();
													}
													return;
												}
											}
											Control container = designer.ElementContainer;
											// Each element container is suspended once, however
											// many selected elements share it; the list lets the
											// finally block resume exactly those.
											if (container != null && !suspendList.Contains(container)) {
                                                ReflectionHelper.InvokeMethod(container, "SuspendElementLayout", new Type[0], new object[0]);
												suspendList.Add(designer.ElementContainer);
											}
										}
									}
								}
								// For designers [A, B, C], bring to front reads index Count - i -
								// 1 and visits A, B, C; send to back reads index i and visits C,
								// B, A.
								for (int i = designerList.Count-1; i >= 0; i--) {
                                    if (command.CommandID == StandardCommands.BringToFront) {
										UIElementDesigner designer = designerList[designerList.Count - i - 1];
										if (designer != null) {
											designer.BringToFront();
										}
									}
									else if (command.CommandID == StandardCommands.SendToBack) {
										UIElementDesigner designer = designerList[i];
										if (designer != null) {
											designer.SendToBack();
										}
									}
								}
							}
						}
						finally {
							// Changed notifications and layout resumes run before Commit so they
							// fall inside the transaction.
							if (trans != null && !trans.Canceled) {
								foreach (IComponent parent in changeList) {
									PropertyDescriptor property = TypeDescriptor.GetProperties(parent)["Children"];
									if (changeService != null && property != null) {
										changeService.OnComponentChanged(parent, property, null, null);
									}
								}
                                foreach(Control container in suspendList) {
									// Called by name through reflection, like the suspend call,
									// with false as its single bool argument.
									ReflectionHelper.InvokeMethod(container, "ResumeElementLayout", new Type[] {typeof(bool)}, new object[] {false});
								}
								trans.Commit();
							}
							trans = null;
							// The selection is resynced whether or not the transaction was
							// committed.
							SyncSelection();
						}
					}
				}
				finally {
					Cursor.Current = oldCursor;
				}
			}
            #endregion
            // The displaced command runs after the element pass, except when a canceled checkout
            // returned early.
            command.InvokeBaseCommand();
		}
		//===========================================
		//===========================================
		protected virtual void OnMenuPaste(object sender, EventArgs e) {
			UIElementCommand command = sender as UIElementCommand;
			if(command == null) return;

            // Captured before the displaced paste runs; it later decides which panel receives the
            // pasted elements.
            IComponent parentComponent = m_selectionService != null ? m_selectionService.PrimarySelection as IComponent : null;
			string[] pasteTextArray = null;
			// take old components before paste
			IComponent[] oldComponents = null;
		    
            IDesignerHost host = GetService(typeof(IDesignerHost)) as IDesignerHost;
		    try {
			    if (host != null) {
				    // Snapshot of the container before pasting, compared later by reference to
				    // find the newly created components.
				    oldComponents = new IComponent[host.Container.Components.Count];
                    host.Container.Components.CopyTo(oldComponents, 0);
                    // get clipboard components before paste
                    // these components contain added resources if a clipboard resource managers is supported
                    // if there are not any specific resource manager components in clipboard
                    // a default resource components will be added by def. resource managers
                    //
                    IDataObject data = Clipboard.GetDataObject();
				    // The first string array among the clipboard components is kept; its entries
				    // supply text for the pasted elements in paste order.
				    ICollection comps = Utils.GetComponents(m_site, data);
				    if (comps != null) {
					    foreach (object o in comps) {
						    string[] pasteArray = o as string[];
						    if (pasteArray != null) {
							    pasteTextArray = pasteArray;
							    break;
						    }
					    }
				    }
			    }
		    }
		    catch (Exception) {
		    }

			// restore old command behavior
			command.InvokeBaseCommand();

			Cursor oldCursor = Cursor.Current;
			DesignerTransaction trans = null;
			try {
				try {
					Cursor.Current = Cursors.WaitCursor;
					IComponentChangeService changeService = GetService(typeof(IComponentChangeService)) as IComponentChangeService;
					if (host != null && changeService != null) {
						// we suppose some copy actions on primary selection parent container
						// to set focusability order
						// as new component paste action always comes after the copy actions
						// we need to wrapp the paste action within the transaction of fake PasteChanging action
						// after the paste action we need to be aware of designer transaction state
						// to EndTransaction committed or .Cancel if didn't happen
  						trans = host.CreateTransaction("UIElementCommandSetPaste");
						// clone current components
						IComponent[] components = new IComponent[host.Container.Components.Count];
						// Snapshot after pasting; every component in it that is missing from the
						// earlier snapshot counts as pasted.
						host.Container.Components.CopyTo(components, 0);
						// Starts at -1 so the first new component gets index 0 into the paste text
						// array.
						int pasteCounter = -1;
						List<UIElementDesigner> addList = new List<UIElementDesigner>();
						foreach(IComponent comp in components) {
							bool copiedComponent = true;
							// compare components before and after the paste action
							foreach (IComponent oldComp in oldComponents) {
								// A component is new when no reference in the pre-paste snapshot
								// matches it; each check scans the whole snapshot.
								if (comp == oldComp) {
									copiedComponent = false;
									break;
								}
							}
							// if new component, set default properties
							if (copiedComponent) {
								pasteCounter++;
								UIElementDesigner designer = host.GetDesigner(comp) as UIElementDesigner;
								if (designer != null) {
									Utils.UpdatePasteElementText(comp, pasteTextArray, pasteCounter);
									// Only top-level pasted elements are collected; elements with
									// a parent element stay under that parent.
									if (designer.ParentElement == null) {
                                        addList.Add(designer);
									}
								}
							}
						}
                        if (addList != null && addList.Count > 0 && parentComponent != null) {
                            // If the primary selection does not lead to a panel designer, the
                            // pasted elements are left where the displaced paste put them.
                            UIPanelDesigner panelDesigner = GetParentPanelDesigner(host, parentComponent);
                            if (panelDesigner != null) {
                                UpdatePastePositions(panelDesigner, addList);
                                foreach (UIElementDesigner designer in addList) {
                                    if (designer.ParentElement == null) {
                                        panelDesigner.AddElement(designer.Component, null, false);
                                    }
                                }
                            }
                        }
					}
				}
				finally {
					// A null transaction means the host or the change service was missing, so
					// there is nothing to commit.
					if (trans != null && !trans.Canceled) {
						trans.Commit();
					}
					trans = null;
				}
			}
			finally {
				Cursor.Current = oldCursor;
			}
		}
        #region Helper methods
		//===========================================
		//===========================================
		UIPanelDesigner GetParentPanelDesigner(IDesignerHost host, IComponent component) {
			if (host == null || component == null) {
				return null;
			}
            ComponentDesigner designer = host.GetDesigner(component) as ComponentDesigner;
            // The walk stops at a panel designer, jumps from a panel-control designer to its
            // Panel, or climbs from an element to its parent element; any other designer gives
            // null.
            if (designer is UIPanelDesigner) {
                return designer as UIPanelDesigner;
            }
            else if (designer is UIElementPanelControlDesigner) {
                component = (designer as UIElementPanelControlDesigner).Panel;
                return host.GetDesigner(component) as UIPanelDesigner;
            }
			else if (designer is UIElementDesigner) {
				// A top-level element has no parent element, so the recursive call returns null at
				// its first check.
				component = (designer as UIElementDesigner).ParentElement;
				return GetParentPanelDesigner(host, component);
			}
			return null;
		}
        //===========================================
        //===========================================
        void UpdatePastePositions(UIPanelDesigner parent, List<UIElementDesigner> elementDesigners) {
            IDesignerHost host = GetService(typeof(IDesignerHost)) as IDesignerHost;
            if (parent != null && host != null && elementDesigners != null && elementDesigners.Count > 0) {
                Point l = elementDesigners[0].Bounds.Location;
                Point min = l, max = l;
                foreach (UIElementDesigner designer in elementDesigners) {
                    Rectangle rct = designer.Bounds;
                    if (min.X > rct.X) min.X = rct.X;
                    if (min.Y > rct.Y) min.Y = rct.Y;
                    if (max.X < rct.Right) max.X = rct.Right;
                    if (max.Y < rct.Bottom) max.Y = rct.Bottom;
                }
                // The pasted group's bounding box runs from min to max; shifting by -min moves its
                // top-left corner to the origin.
                Point shift = new Point(-min.X, -min.Y);
                Point delta = new Point();
                if (parent != null) {
                    // if beginning of area coincide with another control, shift
                    Size size = Utils.GetGridSize(m_site);
                    Size contentSize = parent.ContentSize;
                    // Target top-left that centers the group in the panel: with content 400x300
                    // and a box from (50,20) to (150,80), pos is (200-50, 150-30) = (150,120).
                    Point pos = new Point(contentSize.Width / 2, contentSize.Height / 2);
                    pos.X -= (max.X - min.X) / 2;
                    pos.Y -= (max.Y - min.Y) / 2;
                    // When an existing child that was not pasted already sits where the first
                    // pasted element would land, the target moves by one grid size; the scan is a
                    // single pass, so each check uses the position as moved so far.
                    foreach (IComponent component in parent.Children) {
                        UIElementDesigner designer = host.GetDesigner(component) as UIElementDesigner;
                        if (designer != null) {
                            Rectangle r = designer.Bounds;
                            if (!elementDesigners.Contains(designer)) {
                                Point newPoint = elementDesigners[0].Bounds.Location;
                                newPoint.Offset(shift);
                                newPoint.Offset(pos);
                                if (r.Location == newPoint) {
                                    pos += size;
                                }
                            }
                        }
                    }
                    // Final offset: continuing the example, (-50,-20) plus (150,120) gives
                    // (100,100), moving an element at (50,20) to (150,120).
                    shift.Offset(pos);
                }
                // fix layout alignment
                foreach (UIElementDesigner designer in elementDesigners) {
                    ElementLayout layout = designer.ComponentLayout;
                    // Margins change with alignment: a left or top margin grows by the offset, a
                    // right or bottom margin shrinks by it, and stretch adjusts both; other
                    // alignments are left unchanged.
                    switch (layout.HorizontalAlignment) {
                        case HAlignment.Left: layout.LeftMargin += shift.X; break;
                        case HAlignment.Right: layout.RightMargin -= shift.X; break;
                        case HAlignment.Stretch: layout.LeftMargin += shift.X; layout.RightMargin -= shift.X; break;
                    }
                    switch (layout.VerticalAlignment) {
                        case VAlignment.Top: layout.TopMargin += shift.Y; break;
                        case VAlignment.Bottom: layout.BottomMargin -= shift.Y; break;
                        case VAlignment.Stretch: layout.TopMargin += shift.Y; layout.BottomMargin -= shift.Y; break;
                    }
                    // Writing the layout back through the property setter is what applies the
                    // changed margins.
                    designer.ComponentLayout = layout;
                }
            }
            // Runs even when the guard skipped repositioning, so the selection is resynced after
            // every call.
            SyncSelection();
        }
		//===========================================
		//===========================================
		void SyncSelection() {
			// Without a behavior service the call does nothing.
			BehaviorService behaviorService = GetService(typeof(BehaviorService)) as BehaviorService;
			if (behaviorService != null) {
				behaviorService.SyncSelection();
			}
		}
        #endregion
        #endregion
	}
}
