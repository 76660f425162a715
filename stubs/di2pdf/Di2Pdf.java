// Stand-in for the DI-to-PDF converter, written for this project: reads the DI document with the
// DTD it is handed (the one its DOCTYPE names, from the program's DTD folder), lays its element
// text out as XSL-FO and has Apache FOP (Debian package `fop`) write the PDF, with FOP's font
// auto-detection finding the installed fonts. Dates (elements named ...日期) are written as the
// chosen example: 1 = 110/08/24 14:00:00, 2 = 11008241400, 3 = 110年08月24日 下午2時00分; 0 keeps
// them as written.
// Run: java Di2Pdf.java <diFile> <pdfFile> [<dtdFile> [<dateFormat>]]
import java.io.File;
import java.io.StringReader;
import java.nio.charset.StandardCharsets;
import java.nio.file.Files;
import java.nio.file.Path;
import java.util.ArrayList;
import java.util.List;
import java.util.regex.Matcher;
import java.util.regex.Pattern;
import java.util.stream.Stream;

import javax.xml.parsers.DocumentBuilder;
import javax.xml.parsers.DocumentBuilderFactory;

import org.w3c.dom.Document;
import org.w3c.dom.Element;
import org.w3c.dom.NamedNodeMap;
import org.w3c.dom.Node;
import org.xml.sax.InputSource;

public class Di2Pdf {

    // A TrueType Ming font with Chinese and Latin glyphs (Debian package fonts-arphic-uming); FOP
    // cannot read the CFF outlines of the Noto CJK collections.
    private static final String FONTS = "AR PL UMing TW";

    private static final String FOP_CONFIG =
            "<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n"
            + "<fop version=\"1.0\">\n"
            + "  <renderers>\n"
            + "    <renderer mime=\"application/pdf\">\n"
            + "      <fonts><auto-detect/></fonts>\n"
            + "    </renderer>\n"
            + "  </renderers>\n"
            + "</fop>\n";

    public static void main(String[] args) throws Exception {
        if (args.length < 2 || args.length > 4) {
            System.err.println("usage: java Di2Pdf.java <diFile> <pdfFile> [<dtdFile> [<dateFormat>]]");
            System.exit(2);
        }
        File di = new File(localPath(args[0]));
        File pdf = new File(localPath(args[1]));
        File dtd = args.length > 2 ? new File(localPath(args[2])) : null;
        dateFormat = args.length > 3 ? Integer.parseInt(args[3]) : 0;

        String fo = toFo(parse(di, dtd));

        Path work = Files.createTempDirectory("di2pdf");
        try {
            Path foFile = work.resolve("di.fo");
            Path config = work.resolve("fop.xconf");
            Path log = work.resolve("fop.log");
            Files.write(foFile, fo.getBytes(StandardCharsets.UTF_8));
            Files.write(config, FOP_CONFIG.getBytes(StandardCharsets.UTF_8));

            ProcessBuilder pb = new ProcessBuilder("fop", "-q", "-c", config.toString(),
                    "-fo", foFile.toString(), "-pdf", pdf.getAbsolutePath());
            pb.redirectErrorStream(true);
            pb.redirectOutput(log.toFile());
            int rc = pb.start().waitFor();
            if (rc != 0) {
                System.err.println(new String(Files.readAllBytes(log), StandardCharsets.UTF_8));
                System.exit(rc);
            }
        } finally {
            try (Stream<Path> files = Files.walk(work)) {
                files.sorted((a, b) -> b.compareTo(a)).forEach(p -> p.toFile().delete());
            }
        }
    }

    /** The program joins paths with "\"; on this platform they take "/". */
    private static String localPath(String p) {
        return File.separatorChar == '/' ? p.replace('\\', '/') : p;
    }

    private static int dateFormat;

    /**
     * Loads the DI with the given DTD file standing for the one its DOCTYPE names (entities and
     * default attributes come from it); nothing else is fetched. Without a DTD file none is read.
     */
    private static Document parse(File di, File dtd) throws Exception {
        DocumentBuilderFactory f = DocumentBuilderFactory.newInstance();
        f.setValidating(false);
        f.setNamespaceAware(false);
        f.setFeature("http://apache.org/xml/features/nonvalidating/load-external-dtd", dtd != null);
        DocumentBuilder b = f.newDocumentBuilder();
        b.setEntityResolver((publicId, systemId) -> {
            if (dtd != null && systemId != null && systemId.endsWith(dtd.getName())) {
                return new InputSource(dtd.toURI().toString());
            }
            return new InputSource(new StringReader(""));
        });
        return b.parse(di);
    }

    private static String toFo(Document doc) {
        Element root = doc.getDocumentElement();
        StringBuilder fo = new StringBuilder();
        fo.append("<?xml version=\"1.0\" encoding=\"UTF-8\"?>\n");
        fo.append("<fo:root xmlns:fo=\"http://www.w3.org/1999/XSL/Format\">\n");
        fo.append("<fo:layout-master-set><fo:simple-page-master master-name=\"A4\" page-width=\"210mm\" page-height=\"297mm\""
                + " margin-top=\"20mm\" margin-bottom=\"20mm\" margin-left=\"25mm\" margin-right=\"20mm\">"
                + "<fo:region-body/></fo:simple-page-master></fo:layout-master-set>\n");
        fo.append("<fo:page-sequence master-reference=\"A4\"><fo:flow flow-name=\"xsl-region-body\" font-family=\"")
                .append(FONTS).append("\" font-size=\"12pt\" line-height=\"1.6\">\n");
        // The root element names the kind of document (函, 簽, ...): it heads the page.
        fo.append("<fo:block font-size=\"20pt\" font-weight=\"bold\" text-align=\"center\" space-after=\"12pt\">")
                .append(escape(root.getTagName())).append("</fo:block>\n");
        for (Node n = root.getFirstChild(); n != null; n = n.getNextSibling()) {
            if (n instanceof Element) {
                render((Element) n, 0, fo);
            }
        }
        fo.append("</fo:flow></fo:page-sequence></fo:root>\n");
        return fo.toString();
    }

    /**
     * One block per element: its label (段名 of a 段落, 序號 of a 條列, otherwise the element name)
     * followed by its text. The 條列 items of an element follow it, indented one step further.
     */
    private static void render(Element e, int level, StringBuilder fo) {
        String label;
        if (e.getTagName().equals("段落")) {
            label = e.getAttribute("段名");
        } else if (e.getTagName().equals("條列")) {
            label = e.getAttribute("序號");
        } else {
            label = e.getTagName() + "：";
        }

        List<Element> items = new ArrayList<>();
        List<String> parts = new ArrayList<>();
        for (Node n = e.getFirstChild(); n != null; n = n.getNextSibling()) {
            if (n instanceof Element && ((Element) n).getTagName().equals("條列")) {
                items.add((Element) n);
            } else {
                collectText(n, parts);
            }
        }
        if (!e.hasChildNodes()) {
            collectText(e, parts);
        }

        String text = String.join(" ", parts);
        if (e.getTagName().endsWith("日期")) {
            text = formatDate(text);
        }
        fo.append("<fo:block start-indent=\"").append(2 * level).append("em\" space-after=\"4pt\">")
                .append(escape(label + text)).append("</fo:block>\n");
        for (Element item : items) {
            render(item, level + 1, fo);
        }
    }

    /**
     * The text nodes under n, each with its white space collapsed. An empty element (such as
     * <速別 代碼="普通件"/>) holds its value in its attributes: their values are taken instead.
     */
    private static void collectText(Node n, List<String> parts) {
        if (n instanceof Element && !n.hasChildNodes()) {
            NamedNodeMap attrs = n.getAttributes();
            for (int i = 0; i < attrs.getLength(); i++) {
                String v = attrs.item(i).getNodeValue().trim();
                if (!v.isEmpty()) {
                    parts.add(v);
                }
            }
        }
        if (n.getNodeType() == Node.TEXT_NODE || n.getNodeType() == Node.CDATA_SECTION_NODE) {
            String t = n.getNodeValue().replaceAll("\\s+", " ").trim();
            if (!t.isEmpty()) {
                parts.add(t);
            }
        }
        for (Node c = n.getFirstChild(); c != null; c = c.getNextSibling()) {
            collectText(c, parts);
        }
    }

    /**
     * A date read as year, month, day and an optional hour, minute (and second), either in groups
     * of digits (110/08/24 14:00, 中華民國110年8月24日 下午2時) or run together (11008241400,
     * 20210824); years after 1911 are taken as western and turned to the ROC year. Written in the
     * chosen example; text that reads as no date, or format 0, is kept.
     */
    private static String formatDate(String text) {
        if (dateFormat < 1 || dateFormat > 3) {
            return text;
        }
        List<String> g = new ArrayList<>();
        Matcher m = Pattern.compile("\\d+").matcher(text);
        while (m.find()) {
            g.add(m.group());
        }
        if (g.size() == 1) {
            String d = g.get(0);
            int y = d.length() % 2 == 1 ? 3 : 4;
            g.clear();
            if (d.length() >= y + 4 && d.length() <= y + 10) {
                g.add(d.substring(0, y));
                for (int i = y; i + 2 <= d.length(); i += 2) {
                    g.add(d.substring(i, i + 2));
                }
            }
        }
        List<Integer> n = new ArrayList<>();
        for (String x : g) {
            if (x.length() > 4) {
                return text;
            }
            n.add(Integer.parseInt(x));
        }
        if (n.size() < 3) {
            return text;
        }
        int y = n.get(0) > 1911 ? n.get(0) - 1911 : n.get(0);
        int mo = n.get(1), d = n.get(2);
        boolean time = n.size() >= 5;
        int h = time ? n.get(3) : 0, mi = time ? n.get(4) : 0, s = n.size() >= 6 ? n.get(5) : 0;
        if (time && text.contains("下午") && h < 12) {
            h += 12;
        }
        switch (dateFormat) {
            case 1:
                return String.format("%d/%02d/%02d", y, mo, d) + (time ? String.format(" %02d:%02d:%02d", h, mi, s) : "");
            case 2:
                return String.format("%03d%02d%02d", y, mo, d) + (time ? String.format("%02d%02d", h, mi) : "");
            default:
                return String.format("%d年%02d月%02d日", y, mo, d)
                        + (time ? String.format(" %s%d時%02d分", h < 12 ? "上午" : "下午", h > 12 ? h - 12 : h, mi) : "");
        }
    }

    private static String escape(String s) {
        return s.replace("&", "&amp;").replace("<", "&lt;").replace(">", "&gt;");
    }
}
