// Stand-in for the PDF tools jar the program runs (`java -cp <jar> Concat <out.pdf> <in.pdf>...`):
// writes the pages of the inputs, in order, to <out.pdf>, handing the work to PDFBox.
import org.apache.pdfbox.io.MemoryUsageSetting;
import org.apache.pdfbox.multipdf.PDFMergerUtility;

public class Concat {
    public static void main(String[] args) throws Exception {
        PDFMergerUtility merger = new PDFMergerUtility();
        merger.setDestinationFileName(args[0]);
        for (int i = 1; i < args.length; i++) {
            merger.addSource(args[i]);
        }
        merger.mergeDocuments(MemoryUsageSetting.setupMainMemoryOnly());
    }
}
