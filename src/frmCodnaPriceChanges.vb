' Hosts a self-contained HTML page in a WebView2 control inside a dockable form and feeds it the
' items whose catalog prices changed during a chosen period. The page sends plain string messages
' to PageMessage, which routes them to LoadPeriod. LoadPeriod reads changes off the UI thread,
' turns each row into a compact JSON item and posts a typed message ("loading", "error" or "data")
' back to the page, whose script does the search, direction filter, sorting and paging on its
' side. StartPage must finish navigation before any load runs; until then ShowPeriod only records
' the period. Successful results are cached per period, and a version counter drops results from
' loads that a newer request has replaced.
Imports Microsoft.Web.WebView2.Core
Imports Microsoft.Web.WebView2.WinForms
Imports Newtonsoft.Json.Linq
Imports System.ComponentModel
Imports System.Globalization
Imports System.IO
Imports System.Threading.Tasks
Imports WeifenLuo.WinFormsUI.Docking

Public Class frmCodnaPriceChanges
    Inherits DockContent

    ''' <summary>
    ''' Holds the last successful "data" payload for each period key. Error results are never
    ''' stored, so going back to a failed period tries the fetch again. A forced refresh overwrites
    ''' the entry.
    ''' </summary>
    Private ReadOnly cache As New Dictionary(Of String, JObject)(StringComparer.Ordinal)
    ''' <summary>
    ''' Remembered even before the page is ready, so the NavigationCompleted handler can load
    ''' whichever period was asked for first.
    ''' </summary>
    Private currentPeriod As String = "today"
    Private pageReady As Boolean
    ''' <summary>
    ''' Raised by every LoadPeriod call, cache hits included. A fetch posts only if its captured
    ''' version is still the newest. For example, clicking "week" and then "month" while the week
    ''' fetch is still running means the week result is dropped.
    ''' </summary>
    Private loadVersion As Integer
    ''' <summary>
    ''' Stops a second StartPage from running while the first is still awaiting WebView2 creation.
    ''' </summary>
    Private starting As Boolean

    ''' <summary>
    ''' The page's script posts "period:&lt;key&gt;" when a tab is clicked and "refresh" from the
    ''' button. It reads messages with type, period, items, message and updated fields, and it shows
    ''' matches in pages of 200 cards.
    ''' </summary>
    Private Const PageHtml As String =
        "<!doctype html><html lang='ar' dir='rtl'><head><meta charset='utf-8'>
<link href='https://fonts.googleapis.com/css2?family=Cairo:wght@500;600;700;800&display=swap' rel='stylesheet'>
<style>
:root{--paper:#f5f2ea;--card:#fffdf8;--ink:#17221f;--muted:#5d6b66;--line:#e2dccd;--green:#0f5c4a;--green-2:#0b4538;
--up:#b4400f;--up-bg:#fbe9df;--down:#1d6b3f;--down-bg:#e3f2e7;--radius:14px;--sans:'Cairo',Tahoma,system-ui,sans-serif}
*{box-sizing:border-box}
body{margin:0;background:var(--paper);color:var(--ink);font:500 16px/1.65 var(--sans);font-variant-numeric:tabular-nums;
background-image:radial-gradient(circle at 100% 0,rgba(15,92,74,.07),transparent 40%),repeating-linear-gradient(0deg,transparent 0 31px,rgba(23,34,31,.025) 31px 32px);min-height:100vh}
.top{position:sticky;top:0;z-index:5;display:flex;align-items:center;justify-content:space-between;gap:12px;padding:10px 16px;
background:rgba(245,242,234,.94);backdrop-filter:blur(8px);border-bottom:1px solid var(--line)}
.brand{display:flex;align-items:center;gap:8px;font:700 20px/1 var(--sans)}
.brand b{color:var(--green);font-weight:800}
.mark{display:grid;place-items:center;width:30px;height:30px;border-radius:9px;background:var(--green)}
.mark svg{width:18px;fill:var(--paper)}
.btn{display:inline-flex;align-items:center;justify-content:center;min-height:36px;padding:0 14px;border:0;border-radius:12px;
background:var(--green);color:#fff;font:700 14px/1 var(--sans);cursor:pointer}
.btn:hover{background:var(--green-2)}
main{max-width:980px;margin:0 auto;padding:0 16px 48px}
.tabs{display:flex;gap:6px;margin:16px 0 10px;overflow-x:auto}
.tabs a{flex:none;padding:8px 14px;border-radius:999px;color:var(--ink);background:var(--card);border:1px solid var(--line);
font-size:14px;cursor:pointer;user-select:none}
.tabs a.on{background:var(--ink);color:var(--paper);border-color:var(--ink)}
.filters{display:grid;grid-template-columns:1fr 150px 150px;gap:8px;margin-bottom:8px}
.filters input,.filters select{width:100%;min-height:44px;padding:0 14px;border:1px solid var(--line);border-radius:12px;
background:var(--card);color:var(--ink);font:400 15px var(--sans)}
.filters input:focus,.filters select:focus{outline:2px solid var(--green);outline-offset:1px}
.count{margin:4px 0 8px;color:var(--muted);font-size:14px}.count b{color:var(--ink)}
.count .u{color:var(--up)}.count .d{color:var(--down)}
.list{display:grid;gap:12px;padding:4px 0}
.card{position:relative;padding:14px 16px 12px;background:var(--card);border:1px solid var(--line);border-radius:var(--radius);
box-shadow:0 1px 2px rgba(23,34,31,.04)}
.card::before{content:'';position:absolute;inset:12px 0 12px auto;width:4px;border-radius:4px 0 0 4px;background:var(--up)}
.card.down::before{background:var(--down)}
.row1{display:flex;align-items:flex-start;justify-content:space-between;gap:10px}
.card h3{margin:0;font:700 16px/1.45 var(--sans);unicode-bidi:plaintext;overflow-wrap:anywhere}
.card .ar{color:var(--muted);font-size:14px;unicode-bidi:plaintext}
.pct{flex:none;padding:3px 9px;border-radius:999px;font:600 14px/1.3 var(--sans);color:var(--up);background:var(--up-bg);direction:ltr}
.down .pct{color:var(--down);background:var(--down-bg)}
.row2{display:flex;align-items:center;justify-content:space-between;gap:10px;margin-top:8px}
.tag{display:flex;align-items:baseline;gap:8px;direction:ltr}
.tag s{color:var(--muted);font-size:15px;text-decoration-thickness:1.5px}
.tag strong{font-size:24px;font-weight:800}
.tag small{color:var(--muted)}
.arrow{color:var(--muted)}
time{color:var(--muted);font-size:13px;white-space:nowrap}
.meta{display:grid;grid-template-columns:repeat(auto-fit,minmax(150px,1fr));gap:6px 14px;margin:10px 0 0;padding-top:10px;
border-top:1px dashed var(--line);font-size:13px}
.meta dt{color:var(--muted);font-size:12px}.meta dd{margin:0;font-weight:500;unicode-bidi:plaintext;overflow-wrap:anywhere}
.empty{padding:28px 16px;text-align:center;color:var(--muted);background:var(--card);border:1px dashed var(--line);border-radius:var(--radius)}
.err{padding:14px;border-radius:12px;background:var(--up-bg);color:var(--up);font-weight:600}
.updated{color:var(--muted);font-size:13px;text-align:center;margin-top:12px}
.more{text-align:center;padding:10px}
mark{background:#fff4d6;color:inherit;border-radius:3px}
</style></head><body>
<header class='top'><div class='brand'><span class='mark'><svg viewBox='0 0 24 24'><path d='M9 3h6v6h6v6h-6v6H9v-6H3V9h6z'/></svg></span>
<span>Codna Items · <b>الأسعار الجديدة</b></span></div><button class='btn' id='refresh'>تحديث</button></header>
<main>
<nav class='tabs' id='tabs'><a data-p='today'>اليوم</a><a data-p='yesterday'>أمس</a><a data-p='week'>آخر 7 أيام</a><a data-p='month'>آخر 30 يوم</a><a data-p='archive'>الأرشيف</a></nav>
<div class='filters'><input id='q' type='search' placeholder='ابحث باسم الصنف عربي أو إنجليزي، الكود الدولي، أو الشركة'>
<select id='dir'><option value=''>الزيادة والنقص</option><option value='up'>زيادة بس</option><option value='down'>نقص بس</option></select>
<select id='sort'><option value='date'>الأحدث الأول</option><option value='pct'>أعلى نسبة تغيير</option><option value='name'>بالاسم</option></select></div>
<div class='count' id='count'></div>
<section class='list' id='list'></section>
<div class='more' id='more'></div>
<div class='updated' id='updated'></div>
</main>
<script>
const host=window.chrome&&window.chrome.webview;let data=[],period='today',shown=0;const PAGE=200;
const $=id=>document.getElementById(id);
const esc=s=>String(s??'').replace(/[&<>""']/g,c=>({'&':'&amp;','<':'&lt;','>':'&gt;','""':'&quot;',""'"":'&#39;'}[c]));
const months=['يناير','فبراير','مارس','أبريل','مايو','يونيو','يوليو','أغسطس','سبتمبر','أكتوبر','نوفمبر','ديسمبر'];
const day=d=>{const p=d.split('-');return (+p[2])+' '+months[+p[1]-1];};
function setTab(p){period=p;document.querySelectorAll('#tabs a').forEach(a=>a.classList.toggle('on',a.dataset.p===p));}
document.querySelectorAll('#tabs a').forEach(a=>a.onclick=()=>{setTab(a.dataset.p);host&&host.postMessage('period:'+a.dataset.p);});
$('refresh').onclick=()=>host&&host.postMessage('refresh');
['q','dir','sort'].forEach(id=>$(id).addEventListener('input',()=>render(true)));
function hl(text,q){const t=esc(text);if(!q)return t;const i=t.toLowerCase().indexOf(esc(q).toLowerCase());return i<0?t:t.slice(0,i)+'<mark>'+t.slice(i,i+esc(q).length)+'</mark>'+t.slice(i+esc(q).length);}
function filtered(){const q=$('q').value.trim().toLowerCase(),dir=$('dir').value;
let r=data.filter(x=>(!dir||(dir==='up'?+x.new>+x.old:+x.new<+x.old))&&(!q||[x.en,x.ar,x.barcode,x.company,x.category].some(v=>String(v||'').toLowerCase().includes(q))));
const s=$('sort').value;if(s==='pct')r.sort((a,b)=>Math.abs(b.pct)-Math.abs(a.pct));else if(s==='name')r.sort((a,b)=>(a.en||a.ar).localeCompare(b.en||b.ar));
else r.sort((a,b)=>b.day.localeCompare(a.day));return r;}
function card(x,q){const down=+x.new<+x.old,meta=[];
if(x.company)meta.push(['الشركة',x.company]);if(x.category)meta.push(['التصنيف',x.category]);if(x.barcode)meta.push(['الكود الدولي',x.barcode]);
if(x.phOld||x.phNew)meta.push(['سعر الصيدلية',(x.phOld||'—')+' ← '+(x.phNew||'—')]);if(x.dist)meta.push(['المخازن',x.dist]);
return `<article class='card ${down?'down':'up'}'><div class='row1'><div><h3 dir='ltr'>${hl(x.en||x.ar,q)}</h3>${x.en&&x.ar?`<div class='ar'>${hl(x.ar,q)}</div>`:''}</div>
<span class='pct'>${x.pct>0?'+':''}${x.pct}%</span></div><div class='row2'><div class='tag'><s>${esc(x.old)}</s><span class='arrow'>→</span><strong>${esc(x.new)}</strong><small>ج</small></div>
<time>${day(x.day)}</time></div>${meta.length?`<dl class='meta'>${meta.map(m=>`<div><dt>${m[0]}</dt><dd>${hl(m[1],q)}</dd></div>`).join('')}</dl>`:''}</article>`;}
function render(reset){const r=filtered(),q=$('q').value.trim();if(reset)shown=0;const up=r.filter(x=>+x.new>+x.old).length;
$('count').innerHTML=`<b>${r.length}</b> صنف اتغيّر سعره · <span class='u'>زيادة ${up}</span> · <span class='d'>نقص ${r.length-up}</span>`;
if(!r.length){$('list').innerHTML=`<div class='empty'>${data.length?'مفيش أصناف مطابقة للبحث':'لا توجد أصناف تغيّر سعرها في السوق خلال الفترة المحددة'}</div>`;$('more').innerHTML='';return;}
const next=Math.min(r.length,shown+PAGE);$('list').innerHTML=r.slice(0,next).map(x=>card(x,q)).join('');shown=next;
$('more').innerHTML=next<r.length?`<button class='btn' id='loadMore'>اعرض ${Math.min(PAGE,r.length-next)} كمان (فاضل ${r.length-next})</button>`:'';
const m=$('loadMore');if(m)m.onclick=()=>render(false);}
host&&host.addEventListener('message',e=>{const m=e.data;if(m.period)setTab(m.period);
if(m.type==='loading'){$('count').textContent='جاري تحميل الأسعار من كودنا درج...';$('list').innerHTML='';$('more').innerHTML='';$('updated').textContent='';}
else if(m.type==='error'){data=[];$('count').textContent='';$('list').innerHTML=`<div class='err'>${esc(m.message)}</div>`;$('more').innerHTML='';}
else if(m.type==='data'){data=m.items||[];render(true);$('updated').textContent='آخر تحديث '+m.updated;}});
setTab('today');$('q').focus();
</script></body></html>"

    ''' <summary>
    ''' Must match the tabs' data-p values. Both ShowPeriod and PageMessage reject any key not in
    ''' this list.
    ''' </summary>
    Private Shared ReadOnly PeriodKeys() As String = {"today", "yesterday", "week", "month", "archive"}

    Public Sub New()
        MyBase.New()
        Text = "Codna Items — الأسعار الجديدة"
        TabText = Text
        ' Right-to-left layout suits the Arabic text used in the form title and in the error
        ' label.
        RightToLeft = RightToLeft.Yes
        Controls.Add(view)
        ' WebView2 setup is put off until the form is first shown, rather than done in the
        ' constructor.
        AddHandler Shown, AddressOf StartPage
    End Sub

    ' Switches the displayed period; already fetched data stays cached.
    Public Sub ShowPeriod(periodKey As String)
        ' An unknown key falls back to "today" here, whereas PageMessage simply ignores unknown
        ' keys.
        If Array.IndexOf(PeriodKeys, periodKey) < 0 Then periodKey = "today"
        currentPeriod = periodKey
        ' Without a ready page there is nothing to post to; the NavigationCompleted handler will
        ' later load currentPeriod.
        If pageReady Then LoadPeriod(periodKey, False)
    End Sub

    ' Page -> host messages: "period:<key>" switches period and loads it, "refresh" forces a reload.
    Private Sub PageMessage(sender As Object, e As CoreWebView2WebMessageReceivedEventArgs)
        Dim message As String
        Try
            ' Returns Nothing or throws when the page posted something that is not a string, such
            ' as an object. Both cases are dropped without comment.
            message = e.TryGetWebMessageAsString()
        Catch
            Return
        End Try
        If message Is Nothing Then Return
        If message.StartsWith("period:", StringComparison.Ordinal) Then
            ' Seven is the length of "period:", so "period:week" yields "week".
            Dim key As String = message.Substring(7)
            If Array.IndexOf(PeriodKeys, key) >= 0 Then
                currentPeriod = key
                LoadPeriod(key, False)
            End If
        ElseIf message = "refresh" Then
            ' Forces a new fetch for the current period, skipping the cache and replacing its
            ' entry.
            LoadPeriod(currentPeriod, True)
        End If
    End Sub

    Private Sub Post(payload As JObject)
        ' Messages are dropped when the form is gone or WebView2 failed to start. Load results
        ' arriving after closing therefore go nowhere.
        If IsDisposed OrElse view.CoreWebView2 Is Nothing Then Return
        ' Sent as JSON, so the page's message handler gets a parsed object in e.data rather than a
        ' string.
        view.CoreWebView2.PostWebMessageAsJson(payload.ToString(Newtonsoft.Json.Formatting.None))
    End Sub

    ''' <summary>
    ''' Gives back "" for a null token, a missing property or a JSON null, and otherwise the trimmed
    ''' text. The page's truthiness checks therefore treat absent and blank fields alike.
    ''' </summary>
    Private Shared Function JText(token As JToken, name As String) As String
        Dim value As JToken = If(token IsNot Nothing, token(name), Nothing)
        If value Is Nothing OrElse value.Type = JTokenType.Null Then Return ""
        Return value.ToString().Trim()
    End Function

    Private Async Sub StartPage(sender As Object, e As EventArgs)
        If starting OrElse view.CoreWebView2 IsNot Nothing Then Return
        starting = True
        Try
            Dim root As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData),
                                              "SalesAndInventory", "CodnaPrices")
            ' Places the WebView2 user data folder under the local application data path instead
            ' of beside the executable.
            Dim webEnvironment As CoreWebView2Environment = Await CoreWebView2Environment.CreateAsync(Nothing, root, Nothing)
            ' The form can be closed while the await is pending. Carrying on would touch a
            ' disposed control.
            If IsDisposed Then Return
            Await view.EnsureCoreWebView2Async(webEnvironment)
            If IsDisposed Then Return
            view.CoreWebView2.Settings.AreDevToolsEnabled = False
            view.CoreWebView2.Settings.IsStatusBarEnabled = False
            AddHandler view.CoreWebView2.WebMessageReceived, AddressOf PageMessage
            ' Setting pageReady only after navigation ensures the page's message listener exists
            ' before the first post.
            AddHandler view.CoreWebView2.NavigationCompleted, Sub()
                                                                  pageReady = True
                                                                  LoadPeriod(currentPeriod, False)
                                                              End Sub
            ' Marking the request handled stops the page from opening any new windows.
            AddHandler view.CoreWebView2.NewWindowRequested, Sub(sender2, args2)
                                                                 args2.Handled = True
                                                             End Sub
            view.CoreWebView2.NavigateToString(PageHtml)
        Catch ex As Exception
            ' If WebView2 cannot start, a label with the exception text is shown in place of the
            ' page.
            Controls.Add(New Label With {
                .Dock = DockStyle.Top,
                .Height = 60,
                .TextAlign = ContentAlignment.MiddleCenter,
                .Text = "تعذر فتح الصفحة. تأكد من تثبيت Microsoft Edge WebView2." & Environment.NewLine & ex.Message})
        Finally
            ' Reset even on failure; a later Shown event can retry only while CoreWebView2 is
            ' still Nothing.
            starting = False
        End Try
    End Sub

    Private Async Sub LoadPeriod(periodKey As String, force As Boolean)
        loadVersion += 1
        Dim version As Integer = loadVersion
        ' A cache hit has already raised loadVersion, so any fetch still running for another
        ' period will not overwrite what is shown now.
        If Not force AndAlso cache.ContainsKey(periodKey) Then
            Post(cache(periodKey))
            Return
        End If
        Post(New JObject From {{"type", "loading"}, {"period", periodKey}})
        ' Ranges count both ends and run up to today. "week" spans today minus 6 through today (7
        ' days), "month" covers 30 days and "archive" covers 62. "today" and any other key stay at
        ' a single day.
        Dim dateTo As Date = Date.Today
        Dim dateFrom As Date = Date.Today
        Select Case periodKey
            Case "yesterday"
                dateFrom = Date.Today.AddDays(-1)
                dateTo = dateFrom
            Case "week"
                dateFrom = Date.Today.AddDays(-6)
            Case "month"
                dateFrom = Date.Today.AddDays(-29)
            Case "archive"
                dateFrom = Date.Today.AddDays(-61)
        End Select
        ' Copied to a local so the thread-pool lambda uses the value read at this moment.
        Dim connectionString As String = cs
        Try
            ' Read runs on a background thread. The await resumes on the UI thread, where the
            ' checks and posts below happen.
            Dim access As FenvizoCatalogAccess = Await Task.Run(Function() FenvizoCatalogAccess.Read(connectionString))
            If IsDisposed OrElse version <> loadVersion Then Return
            ' No access object means there is no link to the catalog service, and the page shows
            ' the setup instructions instead of data.
            If access Is Nothing Then
                Post(New JObject From {{"type", "error"}, {"period", periodKey},
                                       {"message", "البرنامج مش مربوط بكودنا درج. افتح «أصناف وأسعار جديدة» ← تبويب Codna Items واضغط «طلب الانضمام لكودنا درج»."}})
                Return
            End If
            Dim days = Await access.FetchChanges(dateFrom, dateTo, 50)
            If IsDisposed OrElse version <> loadVersion Then Return
            Dim culture As CultureInfo = CultureInfo.InvariantCulture
            Dim items As New JArray()
            ' Each entry pairs a date key with a row object. The key becomes the item's "day",
            ' which the page sorts on and formats.
            For Each day In days
                Dim row As JObject = day.Value
                Dim oldPrice, newPrice As Decimal
                ' Any row whose old or new price does not parse with invariant culture is skipped
                ' entirely rather than shown with a blank price.
                If Not Decimal.TryParse(Convert.ToString(row("old_price")), NumberStyles.Any, culture, oldPrice) OrElse
                   Not Decimal.TryParse(Convert.ToString(row("new_price")), NumberStyles.Any, culture, newPrice) Then
                    Continue For
                End If
                ' The change is a percentage of the old price, rounded to one decimal. For
                ' example, 40 to 46 gives 6 × 100 / 40 = 15.0. A zero or negative old price yields
                ' 0 to avoid dividing by zero.
                Dim pct As Decimal = If(oldPrice > 0, Math.Round((newPrice - oldPrice) * 100D / oldPrice, 1), 0D)
                items.Add(New JObject From {
                    {"id", JText(row, "product_id")},
                    {"ar", JText(row, "name_ar")},
                    {"en", JText(row, "name_en")},
                    {"barcode", JText(row, "barcode")},
                    {"company", JText(row, "manufacturer")},
                    {"category", JText(row, "category")},
                    {"old", oldPrice.ToString("0.##", culture)},
                    {"new", newPrice.ToString("0.##", culture)},
                    {"pct", pct},
                    {"phOld", JText(row, "pharmacy_old")},
                    {"phNew", JText(row, "pharmacy_new")},
                    {"dist", JText(row, "distributors")},
                    {"day", day.Key.ToString("yyyy-MM-dd", culture)}})
            Next
            Dim payload As New JObject From {
                {"type", "data"},
                {"period", periodKey},
                {"items", items},
                {"from", dateFrom.ToString("yyyy-MM-dd", culture)},
                {"to", dateTo.ToString("yyyy-MM-dd", culture)},
                {"updated", Date.Now.ToString("hh:mm tt", CultureInfo.GetCultureInfo("ar-EG"))}}
            cache(periodKey) = payload
            Post(payload)
        Catch ex As FenvizoUnauthorizedException
            If Not IsDisposed AndAlso version = loadVersion Then
                Post(New JObject From {{"type", "error"}, {"period", periodKey},
                                       {"message", ex.Message & " جدّد الاشتراك من تبويب Codna Items."}})
            End If
        Catch ex As InvalidOperationException
            If Not IsDisposed AndAlso version = loadVersion Then
                Post(New JObject From {{"type", "error"}, {"period", periodKey}, {"message", ex.Message}})
            End If
        Catch ex As Exception
            If Not IsDisposed AndAlso version = loadVersion Then
                Post(New JObject From {{"type", "error"}, {"period", periodKey},
                                       {"message", "تعذر قراءة الأسعار من كودنا درج. تأكد من الإنترنت واضغط تحديث."}})
            End If
        End Try
    End Sub
End Class
