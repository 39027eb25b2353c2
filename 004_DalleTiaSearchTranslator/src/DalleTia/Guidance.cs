using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Windows.Forms;

namespace DalleTia.Guidance
{
    /// <summary>
    /// One step of a scenario: what to show, which part of the form to point at, and which event of
    /// that part moves the guide on.
    /// </summary>
    public class Scene
    {
        public string Title { get; private set; }
        public string Detail { get; private set; }
        public string UIParts { get; private set; }
        public string RelProp { get; private set; }
        public string Tooltip { get; private set; }
        public bool Visible { get; private set; }
        public string Event { get; private set; }

        public Scene(string title, string detail, string uiParts, string relProp, string tooltip, bool visible, string eventName)
        {
            Title = title;
            Detail = detail;
            UIParts = uiParts;
            RelProp = relProp;
            Tooltip = tooltip;
            Visible = visible;
            Event = eventName;
        }
    }

    public class Scenario
    {
        public string Title { get; private set; }
        public string Description { get; private set; }
        public Scene[] Scenes { get; private set; }

        public Scenario(string title, string description, Scene[] scenes)
        {
            Title = title;
            Description = description;
            Scenes = scenes;
        }
    }

    public class ScenarioCollection : List<Scenario>
    {
    }

    /// <summary>
    /// かんたんガイド: shows the scenarios beside the form and runs the one the person picks, scene
    /// by scene.
    /// </summary>
    public class GuidanceExecutor : Component
    {
        private Form fForm;
        private Form fGuide;
        private ListBox fScenarioList;
        private Label fTitle;
        private Label fDetail;
        private Button fNext;
        private ToolTip fPointer = new ToolTip();
        private Scenario fScenario;
        private int fScene;
        private List<object> fParts = new List<object>();
        private EventInfo fPartEvent;
        private Delegate fPartHandler;

        public ScenarioCollection GuidanceData { get; set; }

        public GuidanceExecutor(IContainer container)
        {
            container.Add(this);
        }

        public void StartGuidance(Form form)
        {
            if (fGuide != null)
            {
                fGuide.Activate();
                return;
            }
            fForm = form;
            fGuide = new Form();
            fGuide.Text = "かんたんガイド";
            fGuide.FormBorderStyle = FormBorderStyle.FixedToolWindow;
            fGuide.StartPosition = FormStartPosition.Manual;
            fGuide.SetBounds(form.Right, form.Top, 260, 240);
            fScenarioList = new ListBox();
            fScenarioList.Name = "lbScenarios";
            fScenarioList.SetBounds(8, 8, 236, 160);
            foreach (Scenario scenario in GuidanceData)
            {
                fScenarioList.Items.Add(scenario.Title);
            }
            fScenarioList.SelectedIndexChanged += delegate { StartScenario(GuidanceData[fScenarioList.SelectedIndex]); };
            fTitle = new Label();
            fTitle.Name = "lblTitle";
            fTitle.SetBounds(8, 8, 236, 20);
            fDetail = new Label();
            fDetail.Name = "lblDetail";
            fDetail.SetBounds(8, 32, 236, 136);
            fNext = new Button();
            fNext.Name = "btNext";
            fNext.Text = "次へ";
            fNext.SetBounds(88, 176, 75, 23);
            fNext.Click += delegate { ShowScene(fScene + 1); };
            Button close = new Button();
            close.Name = "btClose";
            close.Text = "閉じる";
            close.SetBounds(169, 176, 75, 23);
            close.Click += delegate { fGuide.Close(); };
            fGuide.Controls.AddRange(new Control[] { fScenarioList, fTitle, fDetail, fNext, close });
            fTitle.Visible = fDetail.Visible = fNext.Visible = false;
            fGuide.FormClosed += delegate
            {
                EndScene();
                fGuide = null;
            };
            fGuide.Show(form);
        }

        private void StartScenario(Scenario scenario)
        {
            fScenario = scenario;
            fScenarioList.Visible = false;
            fTitle.Visible = fDetail.Visible = fNext.Visible = true;
            ShowScene(0);
        }

        /// <summary>
        /// Shows the scene, points at its part, and waits for the event of each part of that name
        /// where one is named; a scene with no event, or whose part is not there yet, moves on when
        /// the person asks.
        /// </summary>
        private void ShowScene(int index)
        {
            EndScene();
            fScene = index;
            Scene scene = fScenario.Scenes[index];
            fTitle.Text = scene.Title;
            fDetail.Text = scene.Detail;
            fParts = new List<object>();
            if (scene.UIParts != null)
            {
                FindParts(fForm, scene.UIParts, fParts);
            }
            object part = (fParts.Count > 0) ? fParts[0] : null;
            if (part != null && scene.Visible)
            {
                string text = (scene.Tooltip == null) ? null : (string)part.GetType().GetProperty(scene.Tooltip).GetValue(part, null);
                // An empty text (Mono reads an unset ToolTipText as "") shows the scene's title.
                if (string.IsNullOrEmpty(text))
                {
                    text = scene.Title;
                }
                Rectangle bounds = PartBounds(part, scene.RelProp);
                fPointer.Show(text, fForm, bounds.Left, bounds.Bottom);
            }
            if (part != null && scene.Event != null)
            {
                fPartEvent = part.GetType().GetEvent(scene.Event);
                fPartHandler = Delegate.CreateDelegate(fPartEvent.EventHandlerType, this,
                    typeof(GuidanceExecutor).GetMethod("Part_Event", BindingFlags.NonPublic | BindingFlags.Instance));
                foreach (object each in fParts)
                {
                    fPartEvent.AddEventHandler(each, fPartHandler);
                }
            }
            // The last scene asks the person to close the guide.
            fNext.Enabled = (fPartHandler == null) && (index < fScenario.Scenes.Length - 1);
        }

        /// <summary>
        /// Moves on once the form has handled the person's action, so that what the action itself
        /// changes does not count for the next scene.
        /// </summary>
        private void Part_Event(object sender, EventArgs e)
        {
            int scene = fScene;
            fForm.BeginInvoke((MethodInvoker)delegate
            {
                if (fGuide != null && fScene == scene)
                {
                    ShowScene(scene + 1);
                }
            });
        }

        private void EndScene()
        {
            if (fPartHandler != null)
            {
                foreach (object each in fParts)
                {
                    fPartEvent.RemoveEventHandler(each, fPartHandler);
                }
                fPartHandler = null;
            }
            fPointer.Hide(fForm);
        }

        /// <summary>
        /// The controls of the form, and the items of its tool strips, of that name.
        /// </summary>
        private static void FindParts(Control parent, string name, List<object> parts)
        {
            foreach (Control control in parent.Controls)
            {
                if (control.Name == name)
                {
                    parts.Add(control);
                }
                if (control is ToolStrip)
                {
                    parts.AddRange(((ToolStrip)control).Items.Find(name, false));
                }
                FindParts(control, name, parts);
            }
        }

        /// <summary>
        /// The part's bounds in the form's client area; for a tool-strip item, the bounds that
        /// RelProp names where one is given.
        /// </summary>
        private Rectangle PartBounds(object part, string relProp)
        {
            Control control = part as Control;
            if (control != null)
            {
                return fForm.RectangleToClient(control.RectangleToScreen(control.ClientRectangle));
            }
            ToolStripItem item = (ToolStripItem)part;
            Rectangle bounds = item.Bounds;
            if (relProp != null)
            {
                Rectangle rel = (Rectangle)item.GetType().GetProperty(relProp).GetValue(item, null);
                // Mono gives these bounds in the tool strip's coordinates already, .NET relative
                // to the item.
                if (Type.GetType("Mono.Runtime") == null)
                {
                    rel.Offset(item.Bounds.Location);
                }
                bounds = rel;
            }
            return fForm.RectangleToClient(item.Owner.RectangleToScreen(bounds));
        }
    }
}
