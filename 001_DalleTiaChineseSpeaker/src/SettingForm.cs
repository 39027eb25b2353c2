/*
 * Modal dialog for voice volume and rate: the caller sets Volume and Rate before showing it, Load
 * copies them onto the track bars, and OK copies the bars back; Cancel leaves the properties as
 * given.
 */
using System;
using System.Windows.Forms;

namespace DalleTia.ChineseSpeaker
{
    public partial class SettingForm : Form
    {
        public int Volume { get { return m_volume; } set { m_volume = value; } }
        public int Rate { get { return m_rate; } set { m_rate = value; } }

        private int m_volume;
        private int m_rate;

        public SettingForm()
        {
            InitializeComponent();
        }

        private void SettingForm_Load(object sender, EventArgs e)
        {
            tkVolume.Value = m_volume;
            tkRate.Value = m_rate;
        }

        private void btOk_Click(object sender, EventArgs e)
        {
            m_volume = tkVolume.Value;
            m_rate = tkRate.Value;
        }
    }
}
