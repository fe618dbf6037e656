// Part of the SE stand-in (stubs/SEStandIn): Solid Edge is a host program and is not rebuilt.
// A draft's links to the models it shows: a line `modellink file=parts/bracket.par` (relative to
// the draft file). Put after a `view` line it is that view's model (DrawingView.ModelLink); put
// before the first sheet it is a link of the draft alone. The draft's ModelLinks are the links of
// all its views and its own, one per model file. The model is loaded through the application
// when asked for (ModelDocument). FindWhereUsedDocuments finds a draft by these links.
namespace SEStandIn
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Linq;
    using FD = SolidEdgeDraft_VALRETIA;

    [Kind("modellink")]
    public class ModelLink : Element, FD.ModelLink
    {
        /// <summary>The model file as the document file names it.</summary>
        public string File { get; set; } = "";

        public string FileName { get { return OwnerDocument.ResolvePath(File); } }
        public object ModelDocument { get { return OwnerDocument.App.LoadModel(FileName); } }

        internal override void Read(Fields f) { File = f.Str("file"); }
        internal override void Write(Fields f) { f.Set("file", File); }
    }

    public class ModelLinks : FD.ModelLinks
    {
        private readonly DraftDocument _draft;

        internal ModelLinks(DraftDocument draft) { _draft = draft; }

        private List<ModelLink> List
        {
            get
            {
                return _draft.AllElements().OfType<ModelLink>()
                    .GroupBy(l => l.FileName, StringComparer.OrdinalIgnoreCase).Select(g => g.First()).ToList();
            }
        }

        public int Count { get { return List.Count; } }
        public object Parent { get { return _draft; } }
        public FD.ModelLink Item(object Index) { return List[Convert.ToInt32(Index) - 1]; }
        public IEnumerator GetEnumerator() { return List.GetEnumerator(); }
    }

    public partial class DraftDocument
    {
        public FD.ModelLinks ModelLinks { get { return new ModelLinks(this); } }

        internal override IEnumerable<string> UsedFiles
        {
            get { return AllElements().OfType<ModelLink>().Select(l => l.FileName).Distinct(StringComparer.OrdinalIgnoreCase); }
        }
    }

    public partial class DrawingView
    {
        public FD.ModelLink ModelLink { get { return Of<ModelLink>().FirstOrDefault(); } }
    }
}
