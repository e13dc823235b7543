namespace MobileInventurPPC
{
    partial class Form1
    {
        private System.ComponentModel.IContainer components = null;
        private System.Windows.Forms.MainMenu mainMenu1;
        private System.Windows.Forms.Label labelLager;
        private System.Windows.Forms.Label labelArtNr;
        private System.Windows.Forms.Label labelEAN_Code;
        private System.Windows.Forms.Label labelArtBez;
        private System.Windows.Forms.Label labelArtME;
        private System.Windows.Forms.Label labelArtMG;
        private System.Windows.Forms.Label labelArtBestand;
        private System.Windows.Forms.TextBox textBoxArtNr;
        private System.Windows.Forms.TextBox textBoxEAN_Code;
        private System.Windows.Forms.TextBox textBoxArtBez;
        private System.Windows.Forms.TextBox textBoxArtME;
        private System.Windows.Forms.TextBox textBoxArtMG;
        private System.Windows.Forms.Button btnZiffer1;
        private System.Windows.Forms.Button btnZiffer2;
        private System.Windows.Forms.Button btnZiffer3;
        private System.Windows.Forms.Button btnZiffer4;
        private System.Windows.Forms.Button btnZiffer5;
        private System.Windows.Forms.Button btnZiffer6;
        private System.Windows.Forms.Button btnZiffer7;
        private System.Windows.Forms.Button btnZiffer8;
        private System.Windows.Forms.Button btnZiffer9;
        private System.Windows.Forms.Button btnKomma;
        private System.Windows.Forms.Button btnZiffer0;
        private System.Windows.Forms.Button btnClear;
        private System.Windows.Forms.Button btnOK;
        private System.Windows.Forms.Button btnSpeichern;
        private System.Windows.Forms.Button btnAbbrechen;
        private System.Windows.Forms.Button btnZurueck;
        private System.Windows.Forms.TextBox textBoxOK;
        private System.Windows.Forms.Button btnBestandsrechner;
        public System.Windows.Forms.TextBox textBoxArtBestand;
        private System.Windows.Forms.TextBox textBoxGramm;
        private System.Windows.Forms.Label labelGramm;
        private System.Windows.Forms.TextBox textBoxAnzahlEinheiten;
        private System.Windows.Forms.Label labelAnzahlEinheiten;
    }
}
