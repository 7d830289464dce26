// Stand-in for the CAD system: a dimension style: the dimension variables that its dimensions take.
using Autodesk.AutoCAD.Colors;

namespace Autodesk.AutoCAD.DatabaseServices
{
    public sealed class DimStyleTableRecord : SymbolTableRecord
    {
        public int Dimadec { get; set; } = 2;

        public bool Dimalt { get; set; }

        public int Dimaltd { get; set; } = 2;

        public double Dimaltf { get; set; } = 25.4;

        public double Dimaltrnd { get; set; }

        public int Dimalttd { get; set; } = 2;

        public int Dimalttz { get; set; }

        public int Dimaltu { get; set; } = 2;

        public int Dimaltz { get; set; }

        public string Dimapost { get; set; } = "";

        public int Dimarcsym { get; set; }

        /// <summary>
        /// This default is a metric drawing value, as are those of Dimcen, Dimdli, Dimexe, Dimexo,
        /// Dimgap and Dimtxt. A new AutoCAD dimension style record starts with imperial values
        /// instead, such as 0.18 for arrows and text.
        /// </summary>
        public double Dimasz { get; set; } = 2.5;

        public int Dimatfit { get; set; } = 3;

        public int Dimaunit { get; set; }

        public int Dimazin { get; set; }

        public ObjectId Dimblk { get; set; }

        public ObjectId Dimblk1 { get; set; }

        public ObjectId Dimblk2 { get; set; }

        public double Dimcen { get; set; } = 2.5;

        public Color Dimclrd { get; set; } = Color.FromColorIndex(ColorMethod.ByBlock, 0);

        public Color Dimclre { get; set; } = Color.FromColorIndex(ColorMethod.ByBlock, 0);

        public Color Dimclrt { get; set; } = Color.FromColorIndex(ColorMethod.ByBlock, 0);

        public int Dimdec { get; set; } = 2;

        public double Dimdle { get; set; }

        public double Dimdli { get; set; } = 3.75;

        public char Dimdsep { get; set; } = '.';

        public double Dimexe { get; set; } = 1.25;

        public double Dimexo { get; set; } = 0.625;

        public int Dimfrac { get; set; }

        public double Dimfxlen { get; set; } = 1;

        public bool DimfxlenOn { get; set; }

        public double Dimgap { get; set; } = 0.625;

        public double Dimjogang { get; set; } = 0.7853981633974483;

        public int Dimjust { get; set; }

        public ObjectId Dimldrblk { get; set; }

        public double Dimlfac { get; set; } = 1;

        public bool Dimlim { get; set; }

        public ObjectId Dimltex1 { get; set; }

        public ObjectId Dimltex2 { get; set; }

        public ObjectId Dimltype { get; set; }

        public int Dimlunit { get; set; } = 2;

        public LineWeight Dimlwd { get; set; } = LineWeight.ByBlock;

        public LineWeight Dimlwe { get; set; } = LineWeight.ByBlock;

        public string Dimpost { get; set; } = "";

        public double Dimrnd { get; set; }

        public bool Dimsah { get; set; }

        public double Dimscale { get; set; } = 1;

        public bool Dimsd1 { get; set; }

        public bool Dimsd2 { get; set; }

        public bool Dimse1 { get; set; }

        public bool Dimse2 { get; set; }

        public bool Dimsoxd { get; set; }

        public int Dimtad { get; set; }

        public int Dimtdec { get; set; } = 2;

        public double Dimtfac { get; set; } = 1;

        public int Dimtfill { get; set; }

        public Color Dimtfillclr { get; set; } = Color.FromColorIndex(ColorMethod.ByBlock, 0);

        public bool Dimtih { get; set; } = true;

        public bool Dimtix { get; set; }

        public double Dimtm { get; set; }

        public int Dimtmove { get; set; }

        public bool Dimtofl { get; set; }

        public bool Dimtoh { get; set; } = true;

        public bool Dimtol { get; set; }

        public int Dimtolj { get; set; }

        public double Dimtp { get; set; }

        public double Dimtsz { get; set; }

        public double Dimtvp { get; set; }

        public ObjectId Dimtxsty { get; set; }

        public double Dimtxt { get; set; } = 2.5;

        public int Dimtzin { get; set; }

        public bool Dimupt { get; set; }

        public int Dimzin { get; set; }
    }
}
