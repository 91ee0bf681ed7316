// Stand-in for the math parser's native engine (uCalc32.dll / uCalc64.dll), a Windows DLL that
// can't be had here. Built with g++ as libuCalc32.so and libuCalc64.so, the names under which Mono
// finds those DLLs, it exports with the C calling convention the entry points of the bindings that
// the demo window and the example call, and evaluates for real: expressions, variables, functions
// and operators with callbacks, syntax rules, Define, error handlers and floating-point masks.
#include <cfenv>
#include <cmath>
#include <cstdio>
#include <cstring>
#include <map>
#include <memory>
#include <regex>
#include <string>
#include <vector>

namespace {

// ErrorNumberEnum values of uCalc.NET.vb.
enum { Err_None, Err_Dynamically_Defined, Err_Syntax_Error, Err_Undefined_Identifier,
       Err_Datatype_Mismatch = 7, Err_Invalid_Argument_Count, Err_Invalid_Definition,
       Err_Unbalanced_Quote = 16, Err_Float_Division_By_Zero = 19, Err_Float_Inexact_Result,
       Err_Float_Invalid_Operation, Err_Float_Overflow, Err_Float_Underflow };

const char* standardMessage(int n) {
  switch (n) {
    case Err_None: return "No error";
    case Err_Syntax_Error: return "Syntax error";
    case Err_Undefined_Identifier: return "Undefined identifier";
    case Err_Datatype_Mismatch: return "Data type mismatch";
    case Err_Invalid_Argument_Count: return "Invalid number of arguments";
    case Err_Invalid_Definition: return "Invalid definition";
    case Err_Unbalanced_Quote: return "Unbalanced quote";
    case Err_Float_Division_By_Zero: return "Floating point: division by zero";
    case Err_Float_Inexact_Result: return "Floating point: inexact result";
    case Err_Float_Invalid_Operation: return "Floating point: invalid operation";
    case Err_Float_Overflow: return "Floating point: overflow";
    case Err_Float_Underflow: return "Floating point: underflow";
  }
  return "Error";
}

typedef void (*Callback)(void*);
enum Type { NUM, STR, ANY };
enum { FUNC, PREFIX, INFIX, POSTFIX };
enum Builtin { B_NONE, B_ADD, B_SUB, B_MUL, B_DIV, B_POW, B_MOD, B_NEG, B_POS, B_FACT, B_CAT, B_CMP,
               B_SIN, B_COS, B_TAN, B_ATAN, B_SQRT, B_ABS, B_EXP, B_LOG, B_ASC, B_IIF, B_BASE };

struct Abort {};  // unwinds an evaluation once its error has been reported

struct Value { bool str = false; double d = 0; std::string s; };

struct Calc;
struct Node;

struct Item { Calc* calc = nullptr; int kind = 0; virtual ~Item() {} };
enum { VAR_ITEM = 1, FUNC_ITEM, RULE_ITEM };

struct Var : Item {
  std::string name; Type type = NUM; bool isLong = false; Value v;
  void set(Value x) { if (isLong && !x.str) x.d = std::round(x.d); v = x; }
};

struct Param { std::string name; Type type = NUM; bool byExpr = false, byHandle = false; std::unique_ptr<Node> def; };

// A function or an operator: a built-in, a callback of the host program, or a body of its own.
struct Func : Item {
  std::string name; int fix = FUNC, prec = 50; bool rightAssoc = false, variadic = false;
  std::vector<Param> params; Type ret = NUM; bool retLong = false;
  Builtin builtin = B_NONE; Callback cb = nullptr; std::unique_ptr<Node> body;
};

// A syntax rule: pattern elements, replacement text and the defaults of optional captures.
struct El { enum { LIT, QUOTED, CAP, OPT } kind; std::string text; std::shared_ptr<std::regex> re; std::vector<El> sub; };
struct Rule : Item { std::vector<El> pat; std::string repl; std::map<std::string, std::string> defaults; };

struct Expr;
struct Node {
  enum { CONST, VAR, PARAM, CALL, SEQ, LOCAL } k; Type t = NUM; size_t pos = 0;
  Value c; Var* var = nullptr; int idx = 0; Func* f = nullptr;
  std::vector<std::unique_ptr<Node>> kids;   // arguments (null where omitted), statements, Local body
  std::vector<std::unique_ptr<Expr>> exprs;  // ByExpr arguments, as the callback's ArgExpr sees them
  std::unique_ptr<Var> local;
};

struct Expr { Calc* calc; Node* root = nullptr; std::unique_ptr<Node> own; std::string src, out; };

struct Calc {
  std::vector<Var*> vars; std::vector<Func*> funcs; std::vector<Rule*> rules;
  std::vector<std::unique_ptr<Item>> owned;
  std::vector<Callback> handlers; Callback output = nullptr;
  std::vector<std::vector<Value>> frames;
  int mask = 1 | 2;  // FPEnvExceptionEnum bits that are masked: Inexact and Underflow
  int err = Err_None, errLoc = 0, depth = 0; bool aborting = false;
  std::string errMsg, errSym, errExpr, text, out;
};

// The handle that a callback receives: its arguments, its result, and where it was called from.
struct Ctx { Calc* c; Node* n; std::vector<Value>* a; Value result; std::string tmp; };

std::string lower(std::string s) { for (auto& ch : s) ch = (char)tolower((unsigned char)ch); return s; }
bool ieq(const std::string& a, const std::string& b) { return lower(a) == lower(b); }
std::string trim(const std::string& s) {
  size_t b = s.find_first_not_of(" \t\r\n"), e = s.find_last_not_of(" \t\r\n");
  return b == std::string::npos ? "" : s.substr(b, e - b + 1);
}
bool isId0(char ch) { return isalpha((unsigned char)ch) || ch == '_'; }
bool isId(char ch) { return isalnum((unsigned char)ch) || ch == '_'; }
size_t skipWs(const std::string& s, size_t p) { while (p < s.size() && isspace((unsigned char)s[p])) p++; return p; }

std::string fmtNum(double d) {
  if (std::isnan(d)) return "NaN";
  if (std::isinf(d)) return d > 0 ? "Infinity" : "-Infinity";
  char b[40]; snprintf(b, sizeof b, "%.15g", d); return b;
}

// Reports an error: records it, calls the error handlers once, and marks the evaluation to stop.
void report(Calc* c, int num, const std::string& sym, size_t loc, const std::string& msg = "") {
  if (c->aborting) return;
  c->err = num; c->errMsg = msg.empty() ? standardMessage(num) : msg;
  c->errSym = sym; c->errLoc = (int)loc; c->errExpr = c->text; c->aborting = true;
  for (auto h : c->handlers) { Ctx x{c, nullptr, nullptr, {}, {}}; h(&x); }
}
[[noreturn]] void fail(Calc* c, int num, const std::string& sym, size_t loc, const std::string& msg = "") {
  report(c, num, sym, loc, msg); throw Abort();
}

// Each entry point that evaluates opens one of these; the outermost one starts with no error.
struct Entry {
  Calc* c; std::string saved;
  Entry(Calc* c_, const std::string& text) : c(c_), saved(c_->text) {
    if (c->depth++ == 0) { c->err = Err_None; c->errMsg = c->errSym = c->errExpr = ""; c->errLoc = 0; c->aborting = false; feclearexcept(FE_ALL_EXCEPT); }
    c->text = text;
  }
  ~Entry() { c->depth--; c->text = saved; }
};

// ---- tokens ----
size_t tokEnd(const std::string& s, size_t p) {
  size_t n = s.size(); char ch = s[p];
  if (ch == '"' || ch == '\'') { size_t q = s.find(ch, p + 1); return q == std::string::npos ? n : q + 1; }
  if (ch == '#' && p + 1 < n && (tolower(s[p + 1]) == 'h' || tolower(s[p + 1]) == 'b')) {
    size_t q = p + 2; while (q < n && (isxdigit((unsigned char)s[q]) || s[q] == '.')) q++; return q;
  }
  if (isdigit((unsigned char)ch) || (ch == '.' && p + 1 < n && isdigit((unsigned char)s[p + 1]))) {
    size_t q = p; while (q < n && (isdigit((unsigned char)s[q]) || s[q] == '.')) q++;
    if (q < n && tolower(s[q]) == 'e') {
      size_t r = q + 1; if (r < n && (s[r] == '+' || s[r] == '-')) r++;
      if (r < n && isdigit((unsigned char)s[r])) { q = r; while (q < n && isdigit((unsigned char)s[q])) q++; }
    }
    return q;
  }
  if (isId0(ch)) { while (p < n && isId(s[p])) p++; return p; }
  for (const char* m : {"::=", ":=", "<=", ">=", "<>", "==", "!="})
    if (s.compare(p, strlen(m), m) == 0) return p + strlen(m);
  return p + 1;
}

struct Tok { enum { END, NUM, STR, ID, SYM } k; std::string text; size_t pos; };

double number(const std::string& t) {
  if (t[0] != '#') return strtod(t.c_str(), nullptr);
  int base = tolower(t[1]) == 'h' ? 16 : 2; double v = 0, scale = 0;
  for (size_t i = 2; i < t.size(); i++) {
    if (t[i] == '.') { scale = 1; continue; }
    int d = isdigit((unsigned char)t[i]) ? t[i] - '0' : tolower(t[i]) - 'a' + 10;
    if (scale) { scale /= base; v += d * scale; } else v = v * base + d;
  }
  return v;
}

// ---- syntax rules ----
typedef std::map<std::string, std::string> Caps;

std::vector<El> parsePattern(const std::string& s, size_t& p, Rule& r, char close) {
  std::vector<El> v;
  for (;;) {
    p = skipWs(s, p);
    if (p >= s.size()) return v;
    if (s[p] == close) { p++; return v; }
    El e;
    if (s[p] == '[') { p++; e.kind = El::OPT; e.sub = parsePattern(s, p, r, ']'); }
    else if (s[p] == '{') {
      size_t q = s.find('}', p); if (q == std::string::npos) q = s.size();
      std::string in = trim(s.substr(p + 1, q - p - 1)); p = q + 1;
      if (!in.empty() && in[0] == '\'') { e.kind = El::QUOTED; e.text = in.substr(1, in.size() - 2); }
      else {
        e.kind = El::CAP;
        size_t colon = in.find(':'), eq = in.find('=');
        if (colon != std::string::npos) {
          std::string re = trim(in.substr(colon + 1));
          e.re = std::make_shared<std::regex>(re.size() > 1 && re[0] == '\'' ? re.substr(1, re.size() - 2) : re, std::regex::icase);
          in = in.substr(0, colon);
        } else if (eq != std::string::npos) {
          r.defaults[lower(trim(in.substr(0, eq)))] = trim(in.substr(eq + 1)); in = in.substr(0, eq);
        }
        e.text = lower(trim(in));
      }
    } else { size_t q = tokEnd(s, p); e.kind = El::LIT; e.text = s.substr(p, q - p); p = q; }
    v.push_back(std::move(e));
  }
}

bool bind(Caps& caps, const std::string& name, const std::string& text) {
  auto it = caps.find(name);
  if (it != caps.end()) return ieq(it->second, trim(text));  // the same name twice matches equal text
  caps[name] = trim(text); return true;
}

bool isOpen(const std::string& t) { return t == "(" || t == "[" || t == "{"; }
bool isClose(const std::string& t) { return t == ")" || t == "]" || t == "}"; }

// Matches els[i..] at pos, backtracking over where each capture ends and whether each optional part is there.
bool match(const std::string& s, const std::vector<El>& els, size_t i, size_t pos, Caps caps, size_t& end, Caps& out) {
  if (i == els.size()) { end = pos; out = caps; return true; }
  const El& e = els[i];
  size_t p = skipWs(s, pos);
  if (e.kind == El::OPT) {
    std::vector<El> with(e.sub); with.insert(with.end(), els.begin() + i + 1, els.end());
    return match(s, with, 0, pos, caps, end, out) || match(s, els, i + 1, pos, caps, end, out);
  }
  if (p >= s.size()) return false;
  if (e.kind == El::LIT) {
    size_t q = tokEnd(s, p);
    return ieq(s.substr(p, q - p), e.text) && match(s, els, i + 1, q, caps, end, out);
  }
  if (e.kind == El::QUOTED)
    return ieq(s.substr(p, e.text.size()), e.text) && match(s, els, i + 1, p + e.text.size(), caps, end, out);
  if (e.re) {
    std::smatch m;
    if (!std::regex_search(s.cbegin() + p, s.cend(), m, *e.re, std::regex_constants::match_continuous) || !m.length()) return false;
    return bind(caps, e.text, m.str()) && match(s, els, i + 1, p + m.length(), caps, end, out);
  }
  // A capture takes whole tokens with brackets balanced; the last element of a pattern takes all it can.
  bool last = i + 1 == els.size(); int depth = 0; size_t q = p;
  while (q < s.size()) {
    size_t r = tokEnd(s, q); std::string t = s.substr(q, r - q);
    if (depth == 0 && (isClose(t) || t == ";" || (last && t == ","))) break;
    depth += isOpen(t) ? 1 : isClose(t) ? -1 : 0;
    q = r;
    if (depth == 0 && !last) { Caps k = caps; if (bind(k, e.text, s.substr(p, q - p)) && match(s, els, i + 1, q, k, end, out)) return true; }
    q = skipWs(s, q);
  }
  if (!last || depth != 0 || q == p) return false;
  return bind(caps, e.text, s.substr(p, q - p)) && match(s, els, i + 1, q, caps, end, out);
}

Value run(Calc* c, const std::string& text);

std::string substitute(Calc* c, Rule& r, const Caps& caps, const std::string& t) {
  std::string o;
  for (size_t p = 0; p < t.size();) {
    if (t[p] != '{') { o += t[p++]; continue; }
    size_t q = p + 1; int depth = 1;
    while (q < t.size() && depth) { depth += t[q] == '{' ? 1 : t[q] == '}' ? -1 : 0; q++; }
    std::string in = t.substr(p + 1, q - p - 2); p = q;
    size_t colon = in.find(':');
    std::string name = lower(trim(colon == std::string::npos ? in : in.substr(0, colon)));
    auto it = caps.find(name);
    if (colon != std::string::npos) { if (it != caps.end() && !it->second.empty()) o += substitute(c, r, caps, in.substr(colon + 1)); }
    else if (it != caps.end()) o += it->second;
    else if (r.defaults.count(name)) o += r.defaults[name];
  }
  // ~Eval(expr) stands for the value of expr at the time the rule expands.
  for (size_t p; (p = lower(o).find("~eval(")) != std::string::npos;) {
    size_t q = p + 6; int depth = 1;
    while (q < o.size() && depth) { depth += o[q] == '(' ? 1 : o[q] == ')' ? -1 : 0; q++; }
    Value v = run(c, o.substr(p + 6, q - p - 7));
    o = o.substr(0, p) + (v.str ? "\"" + v.s + "\"" : fmtNum(v.d)) + o.substr(q);
  }
  return o;
}

// Replaces each place that a rule matches, leftmost first and later rules first, until none matches.
std::string expand(Calc* c, std::string s) {
  for (int n = 0;; n++) {
    bool hit = false;
    for (size_t p = skipWs(s, 0); p < s.size() && !hit; p = skipWs(s, tokEnd(s, p)))
      for (auto it = c->rules.rbegin(); it != c->rules.rend() && !hit; ++it) {
        size_t end; Caps caps;
        if (match(s, (*it)->pat, 0, p, Caps(), end, caps)) {
          s = s.substr(0, p) + " " + substitute(c, **it, caps, (*it)->repl) + " " + s.substr(end); hit = true;
        }
      }
    if (!hit) return s;
    if (n > 10000) fail(c, Err_Syntax_Error, "", 0, "Syntax rules expand without end");
  }
}

// ---- parser ----
Type typeOf(const std::string& name, bool* isLong = nullptr) {
  std::string t = lower(name);
  if (isLong) *isLong = t == "long";
  return t == "string" ? STR : t == "any" ? ANY : NUM;
}

struct Parser {
  Calc* c; std::string src; std::vector<Tok> t; size_t i = 0;
  Func* owner = nullptr;       // the function whose body is parsed: its parameters are in scope
  std::vector<Var*> scope;     // variables of the Local(...) parts being parsed, innermost last

  Parser(Calc* c_, const std::string& s) : c(c_), src(s) {
    for (size_t p = skipWs(s, 0); p < s.size(); p = skipWs(s, p)) {
      size_t q = tokEnd(s, p); char ch = s[p]; Tok k{Tok::SYM, s.substr(p, q - p), p};
      if (ch == '"' || ch == '\'') {
        if (q - p < 2 || s[q - 1] != ch) fail(c, Err_Unbalanced_Quote, k.text, p);
        k.k = Tok::STR; k.text = s.substr(p + 1, q - p - 2);
      } else if (isdigit((unsigned char)ch) || ((ch == '.' || ch == '#') && q > p + 1)) k.k = Tok::NUM;
      else if (isId0(ch)) k.k = Tok::ID;
      t.push_back(k); p = q;
    }
    t.push_back(Tok{Tok::END, "", s.size()});
  }
  const Tok& cur() { return t[i]; }
  bool is(const char* x) { return t[i].k != Tok::STR && t[i].k != Tok::END && ieq(t[i].text, x); }
  bool accept(const char* x) { if (!is(x)) return false; i++; return true; }
  void expect(const char* x) { if (!accept(x)) fail(c, Err_Syntax_Error, cur().text, cur().pos); }
  std::string ident() { if (cur().k != Tok::ID) fail(c, Err_Syntax_Error, cur().text, cur().pos); return t[i++].text; }
  void end() { if (cur().k != Tok::END) fail(c, Err_Syntax_Error, cur().text, cur().pos); }
  std::string rest() { return src.substr(cur().pos); }

  static std::unique_ptr<Node> mk(int k, size_t pos) { auto n = std::make_unique<Node>(); n->k = (decltype(n->k))k; n->pos = pos; return n; }

  std::unique_ptr<Node> statements() {
    auto n = expr(0);
    if (!is(";")) return n;
    auto s = mk(Node::SEQ, n->pos); s->kids.push_back(std::move(n));
    while (accept(";")) s->kids.push_back(expr(0));
    s->t = s->kids.back()->t; return s;
  }

  Func* findOp(const std::string& sym, int fix1, int fix2) {
    for (auto it = c->funcs.rbegin(); it != c->funcs.rend(); ++it)
      if (((*it)->fix == fix1 || (*it)->fix == fix2) && ieq((*it)->name, sym)) return *it;
    return nullptr;
  }

  std::unique_ptr<Node> expr(int minPrec) {
    auto left = unary();
    for (;;) {
      const Tok& k = cur();
      if (k.k != Tok::SYM && k.k != Tok::ID) break;
      Func* op = findOp(k.text, INFIX, POSTFIX);
      if (!op || op->prec <= minPrec) break;
      i++;
      std::vector<std::unique_ptr<Node>> args; args.push_back(std::move(left));
      if (op->fix == INFIX) args.push_back(expr(op->rightAssoc ? op->prec - 1 : op->prec));
      left = call(k.text, op->fix, std::move(args), k.pos);
    }
    return left;
  }

  std::unique_ptr<Node> unary() {
    const Tok& k = cur();
    if (k.k == Tok::SYM || (k.k == Tok::ID && !(t[i + 1].k == Tok::SYM && t[i + 1].text == "("))) {
      if (Func* op = findOp(k.text, PREFIX, PREFIX)) {
        i++; std::vector<std::unique_ptr<Node>> args; args.push_back(expr(op->prec));
        return call(k.text, PREFIX, std::move(args), k.pos);
      }
    }
    return primary();
  }

  std::unique_ptr<Node> primary() {
    Tok k = cur();
    if (k.k == Tok::NUM || k.k == Tok::STR) {
      i++; auto n = mk(Node::CONST, k.pos);
      if (k.k == Tok::NUM) n->c.d = number(k.text); else { n->c.str = true; n->c.s = k.text; n->t = STR; }
      return n;
    }
    if (accept("(")) { auto n = expr(0); expect(")"); return n; }
    if (k.k != Tok::ID) fail(c, Err_Syntax_Error, k.text, k.pos);
    i++;
    if (ieq(k.text, "Local") && accept("(")) {
      auto n = mk(Node::LOCAL, k.pos);
      n->local = std::make_unique<Var>(); n->local->calc = c; n->local->kind = VAR_ITEM; n->local->name = ident();
      expect(",");
      scope.push_back(n->local.get()); n->kids.push_back(expr(0)); scope.pop_back();
      expect(")"); n->t = n->kids[0]->t; return n;
    }
    if (accept("(")) {
      std::vector<std::unique_ptr<Node>> args;
      if (!accept(")")) for (;;) {
        args.push_back(is(",") || is(")") ? nullptr : expr(0));
        if (accept(")")) break;
        expect(",");
      }
      return call(k.text, FUNC, std::move(args), k.pos);
    }
    if (owner)
      for (size_t j = 0; j < owner->params.size(); j++)
        if (ieq(owner->params[j].name, k.text)) { auto n = mk(Node::PARAM, k.pos); n->idx = (int)j; n->t = owner->params[j].type; return n; }
    for (auto it = scope.rbegin(); it != scope.rend(); ++it)
      if (ieq((*it)->name, k.text)) { auto n = mk(Node::VAR, k.pos); n->var = *it; return n; }
    for (auto it = c->vars.rbegin(); it != c->vars.rend(); ++it)
      if (ieq((*it)->name, k.text)) { auto n = mk(Node::VAR, k.pos); n->var = *it; n->t = (*it)->type; return n; }
    fail(c, Err_Undefined_Identifier, k.text, k.pos);
  }

  // Picks the latest definition of name whose parameters fit the arguments in count and type.
  std::unique_ptr<Node> call(const std::string& name, int fix, std::vector<std::unique_ptr<Node>> args, size_t pos) {
    int why = Err_Undefined_Identifier;
    for (auto it = c->funcs.rbegin(); it != c->funcs.rend(); ++it) {
      Func* f = *it;
      if (f->fix != fix || !ieq(f->name, name)) continue;
      if (why == Err_Undefined_Identifier) why = Err_Invalid_Argument_Count;
      size_t n = args.size();
      if (f->variadic ? n == 0 : n > f->params.size()) continue;
      bool fits = true, typed = true;
      for (size_t j = 0; j < std::max(n, f->params.size()) && fits; j++) {
        const Param& p = f->params[f->variadic ? 0 : j];
        Node* a = j < n ? args[j].get() : nullptr;
        if (!a) { fits = f->variadic || p.def; continue; }
        if (p.byHandle && a->k != Node::VAR) typed = false;
        if (p.type != ANY && p.type != a->t) typed = false;
      }
      if (!fits) continue;
      if (!typed) { why = Err_Datatype_Mismatch; continue; }
      auto node = mk(Node::CALL, pos); node->f = f;
      node->t = f->ret == ANY ? args[1]->t : f->ret;
      for (size_t j = 0; j < n; j++) {
        std::unique_ptr<Expr> e;
        if (args[j] && f->params[f->variadic ? 0 : j].byExpr) { e = std::make_unique<Expr>(); e->calc = c; e->root = args[j].get(); e->src = src; }
        node->exprs.push_back(std::move(e));
      }
      node->kids = std::move(args);
      return node;
    }
    fail(c, why, name, pos);
  }

  // Name(params) [As Type]: params are [ByExpr|ByHandle] Name [...] [As Type] [= default].
  void prototype(Func* f) {
    f->name = ident();
    expect("(");
    if (!accept(")")) for (;;) {
      Param p;
      for (;;) { if (accept("ByExpr")) p.byExpr = true; else if (accept("ByHandle")) p.byHandle = true; else break; }
      p.name = ident();
      while (accept(".")) f->variadic = true;
      if (accept("As")) p.type = typeOf(ident());
      if (accept("=")) p.def = expr(0);
      f->params.push_back(std::move(p));
      if (accept(")")) break;
      expect(",");
    }
    if (accept("As")) f->ret = typeOf(ident(), &f->retLong);
  }

  // {Name [As Type]} operands around the operator's symbol, then [As Type].
  void opPattern(Func* f) {
    int operands = 0, before = -1;  // before: the operands ahead of the symbol
    while (cur().k != Tok::END && !is(":=") && !is("As")) {
      if (accept("{")) {
        Param p; p.name = ident();
        if (accept("As")) p.type = typeOf(ident());
        expect("}"); f->params.push_back(std::move(p)); operands++;
      } else { if (before < 0) before = operands; f->name += t[i++].text; }
    }
    if (f->name.empty() || !operands) fail(c, Err_Invalid_Definition, src, 0);
    f->fix = operands == 2 ? INFIX : before == 0 ? PREFIX : POSTFIX;
    if (accept("As")) f->ret = typeOf(ident(), &f->retLong);
  }
};

// ---- evaluation ----
double num(const Value& v) { return v.str ? strtod(v.s.c_str(), nullptr) : v.d; }
std::string str(const Value& v) { return v.str ? v.s : fmtNum(v.d); }
Value numV(double d) { Value v; v.d = d; return v; }
Value strV(const std::string& s) { Value v; v.str = true; v.s = s; return v; }

// Raises the floating-point exceptions of the last operation that are not masked.
double checked(Calc* c, double r, Node* n) {
  static const int bits[][3] = {{16, FE_INVALID, Err_Float_Invalid_Operation}, {8, FE_DIVBYZERO, Err_Float_Division_By_Zero},
                                {4, FE_OVERFLOW, Err_Float_Overflow}, {2, FE_UNDERFLOW, Err_Float_Underflow}, {1, FE_INEXACT, Err_Float_Inexact_Result}};
  int raised = fetestexcept(FE_ALL_EXCEPT);
  for (auto& b : bits)
    if ((raised & b[1]) && !(c->mask & b[0])) fail(c, b[2], n->f ? n->f->name : "", n->pos);
  return r;
}

Value eval(Calc* c, Node* n);

Value builtin(Calc* c, Node* n, std::vector<Value>& a) {
  Func* f = n->f;
  if (f->builtin == B_CAT) return strV(a[0].s + a[1].s);
  if (f->builtin == B_CMP) {
    int k = a[0].str ? a[0].s.compare(a[1].s) : (a[0].d < a[1].d ? -1 : a[0].d > a[1].d ? 1 : 0);
    const std::string& s = f->name;
    bool r = s == "<" ? k < 0 : s == ">" ? k > 0 : s == "<=" ? k <= 0 : s == ">=" ? k >= 0 : (s == "<>" || s == "!=") ? k != 0 : k == 0;
    return numV(r);
  }
  if (f->builtin == B_ASC) return numV(a[0].s.empty() ? 0 : (unsigned char)a[0].s[0]);
  if (f->builtin == B_BASE) return numV((double)strtoll(a[0].s.c_str(), nullptr, (int)a[1].d));
  double x = a[0].d, y = a.size() > 1 ? a[1].d : 0;
  feclearexcept(FE_ALL_EXCEPT);
  volatile double r = 0;
  switch (f->builtin) {
    case B_ADD: r = x + y; break;
    case B_SUB: r = x - y; break;
    case B_MUL: r = x * y; break;
    case B_DIV: r = x / y; break;
    case B_POW: r = pow(x, y); break;
    case B_MOD: r = fmod(x, y); break;
    case B_NEG: r = -x; break;
    case B_POS: r = x; break;
    case B_FACT: { double p = 1; for (int k = 2; k <= x && k <= 170; k++) p *= k; r = x == std::floor(x) && x <= 170 ? p : tgamma(x + 1); break; }
    case B_SIN: r = sin(x); break;
    case B_COS: r = cos(x); break;
    case B_TAN: r = tan(x); break;
    case B_ATAN: r = atan(x); break;
    case B_SQRT: r = sqrt(x); break;
    case B_ABS: r = fabs(x); break;
    case B_EXP: r = exp(x); break;
    case B_LOG: r = log(x); break;
    default: break;
  }
  return numV(checked(c, r, n));
}

Value invoke(Calc* c, Node* n) {
  Func* f = n->f;
  if (f->builtin == B_IIF) return eval(c, n->kids[num(eval(c, n->kids[0].get())) != 0 ? 1 : 2].get());
  std::vector<Value> a;
  size_t count = f->variadic ? n->kids.size() : f->params.size();
  for (size_t j = 0; j < count; j++) {
    const Param& p = f->params[f->variadic ? 0 : j];
    Node* k = j < n->kids.size() && n->kids[j] ? n->kids[j].get() : p.def.get();
    a.push_back(p.byExpr ? Value() : eval(c, k));
  }
  if (f->builtin) return builtin(c, n, a);
  Value r;
  if (f->cb) {
    Ctx x{c, n, &a, f->ret == STR ? strV("") : Value(), {}};
    f->cb(&x);
    if (c->aborting) throw Abort();
    r = x.result;
  } else {
    c->frames.push_back(a);
    try { r = eval(c, f->body.get()); } catch (...) { c->frames.pop_back(); throw; }
    c->frames.pop_back();
  }
  if (f->retLong && !r.str) r.d = std::round(r.d);
  return r;
}

Value eval(Calc* c, Node* n) {
  switch (n->k) {
    case Node::CONST: return n->c;
    case Node::VAR: return n->var->v;
    case Node::PARAM: return c->frames.back()[n->idx];
    case Node::SEQ: { Value v; for (auto& k : n->kids) v = eval(c, k.get()); return v; }
    case Node::LOCAL: n->local->v = Value(); return eval(c, n->kids[0].get());
    default: return invoke(c, n);
  }
}

// Parses text with the syntax rules applied; for a function's body, owner puts its parameters in scope.
std::unique_ptr<Node> compile(Calc* c, const std::string& text, Func* owner = nullptr) {
  Parser p(c, expand(c, text)); p.owner = owner;
  if (p.cur().k == Tok::END) fail(c, Err_Syntax_Error, "", 0, "Empty expression");
  auto n = p.statements(); p.end(); return n;
}

Value run(Calc* c, const std::string& text) { auto n = compile(c, text); return eval(c, n.get()); }

// ---- definitions ----
template <class T> T* keep(Calc* c, T* item, int kind) { item->calc = c; item->kind = kind; c->owned.emplace_back(item); return item; }

Var* defineVar(Calc* c, const std::string& text) {
  Parser p(c, text);
  Var* v = keep(c, new Var, VAR_ITEM);
  v->name = p.ident();
  bool typed = p.accept("As");
  if (typed) v->type = typeOf(p.ident(), &v->isLong);
  if (p.accept("=")) {
    Value x = run(c, p.rest());
    if (!typed) v->type = x.str ? STR : NUM;
    v->set(v->type == STR ? strV(str(x)) : numV(num(x)));
  } else { p.end(); if (v->type == STR) v->v = strV(""); }
  c->vars.push_back(v); return v;
}

void unlink(Calc* c, Item* item) {
  auto drop = [item](auto& list) { for (size_t j = list.size(); j-- > 0;) if (list[j] == item) { list.erase(list.begin() + j); return; } };
  drop(c->vars); drop(c->funcs); drop(c->rules);
}

// The body after "=" (Func) or ":=" (Op) is an expression over the parameters, syntax rules applied.
void defineBody(Calc* c, Func* f, Parser& p, const char* sep) {
  p.expect(sep);
  c->funcs.push_back(f);  // registered first, so that the body may call itself
  try { f->body = compile(c, p.rest(), f); } catch (...) { unlink(c, f); throw; }
}

Func* defineFunc(Calc* c, const std::string& text, Callback cb, Builtin id = B_NONE) {
  Parser p(c, text);
  Func* f = keep(c, new Func, FUNC_ITEM); f->cb = cb; f->builtin = id;
  p.prototype(f);
  if (cb || id) { p.end(); c->funcs.push_back(f); } else defineBody(c, f, p, "=");
  return f;
}

Func* defineOp(Calc* c, const std::string& text, int prec, bool rightAssoc, Callback cb, Builtin id = B_NONE) {
  Parser p(c, text);
  Func* f = keep(c, new Func, FUNC_ITEM); f->cb = cb; f->builtin = id; f->prec = prec; f->rightAssoc = rightAssoc;
  if (p.is("Precedence") && p.t[p.i + 1].text == "(") {
    p.i += 2;
    Func* like = p.findOp(p.cur().text, INFIX, PREFIX);
    if (!like) like = p.findOp(p.cur().text, POSTFIX, POSTFIX);
    if (!like) fail(c, Err_Undefined_Identifier, p.cur().text, p.cur().pos);
    f->prec = like->prec; p.i++; p.expect(")");
  }
  p.opPattern(f);
  if (cb || id) { p.end(); c->funcs.push_back(f); } else defineBody(c, f, p, ":=");
  return f;
}

Rule* addRule(Calc* c, const std::string& pattern, const std::string& repl) {
  Rule* r = keep(c, new Rule, RULE_ITEM);
  size_t p = 0; r->pat = parsePattern(pattern, p, *r, 0); r->repl = trim(repl);
  if (r->pat.empty()) fail(c, Err_Invalid_Definition, pattern, 0);
  c->rules.push_back(r); return r;
}

Rule* defineSyntax(Calc* c, const std::string& text) {
  size_t k = text.find("::=");
  if (k == std::string::npos) fail(c, Err_Invalid_Definition, text, 0);
  return addRule(c, text.substr(0, k), text.substr(k + 3));
}

// Macro: Name(params) = text becomes the rule Name({p1}, ...) ::= text with each parameter as {p}.
Rule* defineMacro(Calc* c, const std::string& text) {
  Parser p(c, text);
  std::string pattern = p.ident() + "(", repl; std::vector<std::string> params;
  p.expect("(");
  if (!p.accept(")")) for (;;) { params.push_back(p.ident()); pattern += (params.size() > 1 ? ", {" : "{") + params.back() + "}"; if (p.accept(")")) break; p.expect(","); }
  p.expect("=");
  std::string body = p.rest();
  for (size_t q = 0; q < body.size();) {
    size_t e = tokEnd(body, q); std::string t = body.substr(q, e - q); bool param = false;
    for (auto& n : params) if (ieq(n, t)) param = true;
    repl += param ? "{" + t + "}" : t; q = e;
    while (q < body.size() && isspace((unsigned char)body[q])) repl += body[q++];
  }
  return addRule(c, pattern + ")", repl);
}

void builtins(Calc* c) {
  for (const char* s : {"=", "==", "<>", "!=", "<", ">", "<=", ">="}) {
    defineOp(c, std::string("{a} ") + s + " {b}", 10, false, nullptr, B_CMP);
    defineOp(c, std::string("{a As String} ") + s + " {b As String}", 10, false, nullptr, B_CMP);
  }
  struct { const char* def; int prec; Builtin id; } ops[] = {
    {"{a} + {b}", 20, B_ADD}, {"{a As String} + {b As String} As String", 20, B_CAT}, {"{a} - {b}", 20, B_SUB},
    {"{a} MOD {b}", 25, B_MOD}, {"{a} * {b}", 30, B_MUL}, {"{a} / {b}", 30, B_DIV}, {"-{a}", 35, B_NEG},
    {"+{a}", 35, B_POS}, {"{a} ^ {b}", 40, B_POW}, {"{a}!", 50, B_FACT}};
  for (auto& o : ops) defineOp(c, o.def, o.prec, false, nullptr, o.id);
  struct { const char* def; Builtin id; } funcs[] = {
    {"Sin(x)", B_SIN}, {"Cos(x)", B_COS}, {"Tan(x)", B_TAN}, {"Atan(x)", B_ATAN}, {"Sqrt(x)", B_SQRT},
    {"Abs(x)", B_ABS}, {"Exp(x)", B_EXP}, {"Log(x)", B_LOG}, {"Asc(Text As String)", B_ASC},
    {"IIf(Cond, TruePart As Any, FalsePart As Any) As Any", B_IIF}, {"BaseConvert(Text As String, Base)", B_BASE}};
  for (auto& f : funcs) defineFunc(c, f.def, nullptr, f.id);
  defineVar(c, "pi")->set(numV(M_PI));
}

template <class R, class F> R guarded(Calc* c, const std::string& text, R onError, F f) {
  Entry e(c, text);
  try { return f(); }
  catch (Abort&) {}
  catch (std::exception& x) { report(c, Err_Syntax_Error, "", 0, x.what()); }
  return onError;
}

}  // namespace

// ---- exported entry points ----
extern "C" {

void* CreateuCalc(void*) { Calc* c = new Calc; Entry e(c, ""); builtins(c); return c; }
void ReleaseuCalc(void* h) { delete (Calc*)h; }
// There is no licence to be had from this stand-in: it refuses every one and changes nothing.
int License(void*, int, int, int, int, int, int) { return 0; }

const char* EvalStr(void* h, const char* text) {
  Calc* c = (Calc*)h;
  std::string r = guarded(c, text, std::string(), [&] {
    Value v = run(c, text);
    if (v.str || !c->output) return str(v);
    std::vector<Value> a{v};
    Ctx x{c, nullptr, &a, strV(fmtNum(v.d)), {}};
    c->output(&x);
    return str(x.result);
  });
  c->out = c->aborting ? c->errMsg : r;
  return c->out.c_str();
}

double Eval(void* h, const char* text) { Calc* c = (Calc*)h; return guarded(c, text, 0.0, [&] { return num(run(c, text)); }); }

void* Parse(void* h, const char* text, const char*) {
  Calc* c = (Calc*)h;
  Expr* e = new Expr; e->calc = c; e->src = text;
  guarded(c, text, 0, [&] { e->own = compile(c, text); e->root = e->own.get(); return 0; });
  return e;  // without a root its error was reported here; evaluating it gives 0 and reports nothing
}

double Evaluate(void* h) {
  Expr* e = (Expr*)h;
  if (!e || !e->root) return 0;
  return guarded(e->calc, e->src, 0.0, [&] { return num(eval(e->calc, e->root)); });
}

const char* EvaluateStr(void* h) {
  Expr* e = (Expr*)h;
  if (!e || !e->root) return "";
  e->out = guarded(e->calc, e->src, std::string(), [&] { return str(eval(e->calc, e->root)); });
  return e->out.c_str();
}

void ReleaseExpr(void* h) { Expr* e = (Expr*)h; if (e && e->own.get() == e->root) delete e; }

void* DefineVariable(void* h, const char* def, void*) { Calc* c = (Calc*)h; return guarded(c, def, (Var*)nullptr, [&] { return defineVar(c, def); }); }
void SetVariableValue(void* item, double value) { if (item) ((Var*)item)->set(numV(value)); }
void ReleaseItem(void* item) { if (item) unlink(((Item*)item)->calc, (Item*)item); }

void* DefineFunction(void* h, const char* def, Callback cb) { Calc* c = (Calc*)h; return guarded(c, def, (Func*)nullptr, [&] { return defineFunc(c, def, cb); }); }
void* DefineOperator(void* h, const char* def, int prec, int grouping, Callback cb) {
  Calc* c = (Calc*)h; return guarded(c, def, (Func*)nullptr, [&] { return defineOp(c, def, prec, grouping == 1, cb); });
}
void* DefineSyntax(void* h, const char* def) { Calc* c = (Calc*)h; return guarded(c, def, (Rule*)nullptr, [&] { return defineSyntax(c, def); }); }

// Define takes Var:, Const:, Func:, Op:, Syntax: and Macro: definitions.
void* Define(void* h, const char* text, void*, void*) {
  Calc* c = (Calc*)h; std::string s = text;
  return guarded(c, s, (Item*)nullptr, [&]() -> Item* {
    size_t k = s.find(':');
    std::string kind = lower(trim(s.substr(0, k))), rest = k == std::string::npos ? "" : s.substr(k + 1);
    if (kind == "var" || kind == "const") return defineVar(c, rest);
    if (kind == "func") return defineFunc(c, rest, nullptr);
    if (kind == "op") return defineOp(c, rest, 50, false, nullptr);
    if (kind == "syntax") return defineSyntax(c, rest);
    if (kind == "macro") return defineMacro(c, rest);
    fail(c, Err_Invalid_Definition, kind, 0);
  });
}

void* HandleOf(void* h, const char* name, long long, int) {
  Calc* c = (Calc*)h;
  for (auto it = c->funcs.rbegin(); it != c->funcs.rend(); ++it) if (ieq((*it)->name, name)) return *it;
  for (auto it = c->vars.rbegin(); it != c->vars.rend(); ++it) if (ieq((*it)->name, name)) return *it;
  return nullptr;
}
int Precedence_Overload_Item(void* item) { Item* i = (Item*)item; return i && i->kind == FUNC_ITEM ? ((Func*)i)->prec : 0; }

double Arg(void* h, int i) {
  Ctx* x = (Ctx*)h;
  return i >= 1 && i <= (int)x->a->size() ? num((*x->a)[i - 1]) : 0;
}
int ArgCount(void* h) { Ctx* x = (Ctx*)h; return x->a ? (int)x->a->size() : 0; }
const char* ArgStr(void* h, int i) {
  Ctx* x = (Ctx*)h; x->tmp = i >= 1 && i <= (int)x->a->size() ? str((*x->a)[i - 1]) : ""; return x->tmp.c_str();
}
void* ArgExpr(void* h, int i) { Ctx* x = (Ctx*)h; return x->n && i >= 1 && i <= (int)x->n->exprs.size() ? x->n->exprs[i - 1].get() : nullptr; }
void* ArgObj(void* h, int i) {
  Ctx* x = (Ctx*)h;
  return x->n && i >= 1 && i <= (int)x->n->kids.size() && x->n->kids[i - 1] && x->n->kids[i - 1]->k == Node::VAR ? x->n->kids[i - 1]->var : nullptr;
}
void Return(void* h, double v) { ((Ctx*)h)->result = numV(v); }
void ReturnStr(void* h, const char* s) { ((Ctx*)h)->result = strV(s ? s : ""); }
int ErrorRaiseMessage(void* h, const char* msg) {
  Ctx* x = (Ctx*)h; report(x->c, Err_Dynamically_Defined, x->n && x->n->f ? x->n->f->name : "", x->n ? x->n->pos : 0, msg ? msg : "");
  return Err_Dynamically_Defined;
}

void* AddErrorHandler(void* h, Callback cb, int) { ((Calc*)h)->handlers.push_back(cb); return nullptr; }
void* SetOutput_Overload_uCalc_Callback(void* h, Callback cb, const char* type) { if (ieq(type ? type : "", "Double")) ((Calc*)h)->output = cb; return nullptr; }
void FPEnvToggleExceptionMask(void* h, int bit) { ((Calc*)h)->mask ^= bit; }
int FPEnvGetExceptionMask(void* h) { return ((Calc*)h)->mask; }

int ErrorNumber(void* h) { return ((Calc*)h)->err; }
// The message of the current error for 0 or its own number, otherwise the standard text of that number.
const char* ErrorMessage(void* h, int n) { Calc* c = (Calc*)h; return n == Err_None || n == c->err ? c->errMsg.c_str() : standardMessage(n); }
const char* ErrorSymbol(void* h) { return ((Calc*)h)->errSym.c_str(); }
const char* ErrorExpression(void* h) { return ((Calc*)h)->errExpr.c_str(); }
int ErrorLocation(void* h) { return ((Calc*)h)->errLoc; }

}  // extern "C"
