-- ZenveVan tables (MariaDB, lower_case_table_names=1). Loaded into Dalnovio_Aplicador by the start script.

-- Station configuration (J4, J8)
-- one row per station window; idOpcoesForm is FrmMain.Tag
CREATE TABLE IF NOT EXISTS OpcoesForm (
  idOpcoesForm INT AUTO_INCREMENT PRIMARY KEY,
  Texto VARCHAR(100), Nome VARCHAR(100), Terminal VARCHAR(100),
  MonitorExterno INT DEFAULT 0, IdLinhaProd INT DEFAULT 0,
  IdPrinter1 INT DEFAULT 0, IdPrinter2 INT DEFAULT 0, IdPrinterPallet INT DEFAULT 0,
  IdBalanca INT DEFAULT 0, IdLeitor1 INT DEFAULT 0, IdLeitor2 INT DEFAULT 0,
  TipoProducao VARCHAR(50), SaidaRejeito INT DEFAULT 0,
  AtrasoRejeito INT DEFAULT 0, TempoRejeito INT DEFAULT 0,
  TempoBigBag INT DEFAULT 0, AtrasoBigBag INT DEFAULT 0,
  DivisorBag INT DEFAULT 0, DivisorBalanca50KG INT DEFAULT 0,
  AtrasoSinalizador INT DEFAULT 0, TempoSinalizador INT DEFAULT 0,
  IsProducaoBalanca INT DEFAULT 0, IsControlaPeso INT DEFAULT 0, IsConfereRG INT DEFAULT 0,
  SaidaAtiva VARCHAR(10), SinalTrigger VARCHAR(50), SaidaSinalizador VARCHAR(10),
  conferir_peso INT DEFAULT 0
);

CREATE TABLE IF NOT EXISTS printers (
  idPrinter INT AUTO_INCREMENT PRIMARY KEY,
  TipoPrinter VARCHAR(20), IP VARCHAR(50), Porta INT, PrinterWindows VARCHAR(255)
);

CREATE TABLE IF NOT EXISTS balancas (
  idBalanca INT AUTO_INCREMENT PRIMARY KEY,
  tipoSocket VARCHAR(20), TipoCom VARCHAR(20), TipoBalanca VARCHAR(20),
  StringaINI VARCHAR(20), StringaFIN VARCHAR(20), IP VARCHAR(50), Porta INT,
  PortaSerial VARCHAR(20), PortaSpeed INT, DataBits INT, Parity INT, StopBits INT,
  pesagem VARCHAR(20)
);

CREATE TABLE IF NOT EXISTS Leitores (
  idLeitor INT AUTO_INCREMENT PRIMARY KEY,
  TipoCom VARCHAR(20), IP VARCHAR(50), Porta INT,
  PortaSerial VARCHAR(20), PortaSpeed INT, DataBits INT, Parity INT, StopBits INT
);

-- only AggiornaDataBase (J68) touches it; it adds the printer columns when IsCampo misses them
CREATE TABLE IF NOT EXISTS LinhaProd (
  idLinhaProd INT AUTO_INCREMENT PRIMARY KEY,
  Impressora VARCHAR(50), PortaImpressora VARCHAR(50), IPImpressora VARCHAR(50)
);

-- Orders, products, label layouts (J10-J13)
-- idStatusOP: 1 open, 2 producing, 3 finished; semaforo: tag of the terminal holding it
CREATE TABLE IF NOT EXISTS OrdemProd (
  idOrdemProd INT AUTO_INCREMENT PRIMARY KEY,
  NumeroOP VARCHAR(50), Lote VARCHAR(50), DataOP DATETIME, Descricao VARCHAR(255),
  IdProduto INT DEFAULT 0, IdLinhaProd INT DEFAULT 0, idStatusOP INT DEFAULT 1, semaforo INT DEFAULT 0,
  LiderProd VARCHAR(100), IdEtiquetas INT DEFAULT 0, EmbalagemProd INT DEFAULT 0,
  IsMovEstoque INT DEFAULT 0, QtPrevista DOUBLE DEFAULT 0, IsPaletizar INT DEFAULT 0,
  Utente VARCHAR(100), IdLocale INT DEFAULT 0, QuantPallet INT DEFAULT 0,
  QuantExata INT DEFAULT 0, UnidadeLog INT DEFAULT 0
);

-- further columns may be added for label fields (etiquetasMov.campoInterno with origem 'produtos')
CREATE TABLE IF NOT EXISTS Produtos (
  idProduto INT AUTO_INCREMENT PRIMARY KEY,
  Codigo VARCHAR(50), CodigoERP VARCHAR(50),
  Descricao VARCHAR(255), Descricao2 VARCHAR(255), Descricao3 VARCHAR(255),
  idEtiquetas INT DEFAULT 0, QtEmbalagem DOUBLE DEFAULT 0,
  validade INT DEFAULT 0, tipovalidade VARCHAR(10),
  TaraEmbalagem DOUBLE DEFAULT 0, TaraCaixa DOUBLE DEFAULT 0,
  PesoTolMin DOUBLE DEFAULT 0, PesoTolMax DOUBLE DEFAULT 0,
  prefixogs1 VARCHAR(20), FormatoBalanca VARCHAR(255)
);

-- tipocampo: String, DateTime, Int32, Double, LongText
CREATE TABLE IF NOT EXISTS dadosadd (
  iddadosadd INT AUTO_INCREMENT PRIMARY KEY,
  tipocampo VARCHAR(20), nomecampo VARCHAR(50), descricao VARCHAR(100)
);

CREATE TABLE IF NOT EXISTS produtosdadosadd (
  idProduto INT NOT NULL, iddadosadd INT NOT NULL,
  valortext VARCHAR(255), valorInt INT, valorDouble DOUBLE, valorData DATETIME, valorlongtext LONGTEXT,
  PRIMARY KEY (idProduto, iddadosadd)
);

CREATE TABLE IF NOT EXISTS OrdemProddadosadd (
  idOrdemProd INT NOT NULL, iddadosadd INT NOT NULL,
  valortext VARCHAR(255), valorInt INT, valorDouble DOUBLE, valorData DATETIME, valorlongtext LONGTEXT,
  PRIMARY KEY (idOrdemProd, iddadosadd)
);

-- CodZPL holds the template (binary-encoded text when IsConverteZPL=1)
CREATE TABLE IF NOT EXISTS etiquetas (
  idEtiquetas INT AUTO_INCREMENT PRIMARY KEY,
  nome VARCHAR(100), TipoEtiqueta INT DEFAULT 0, IsChrysler INT DEFAULT 0,
  CodZPL LONGTEXT, LocalArquivo VARCHAR(255)
);

-- one row per label field; origem: producao, produtos, dataatual, balanca, combinado
CREATE TABLE IF NOT EXISTS etiquetasMov (
  idEtiquetasMov INT AUTO_INCREMENT PRIMARY KEY,
  idEtiquetas INT DEFAULT 0, campo VARCHAR(100), campoTipo VARCHAR(20), formato VARCHAR(50),
  origem VARCHAR(30), campoInterno VARCHAR(50), campoZPL VARCHAR(50), expressao VARCHAR(255)
);

-- Production of one unit (J20), stock, RG checks (J43, J47)
CREATE TABLE IF NOT EXISTS Producao (
  idProducao INT AUTO_INCREMENT PRIMARY KEY,
  DataHora DATETIME, Etiqueta VARCHAR(50), Quant INT DEFAULT 0, NoLeitura INT DEFAULT 0,
  Temperatura DOUBLE DEFAULT 0, SerialLido VARCHAR(100), Conferido INT DEFAULT 0,
  Mercado VARCHAR(50), LeituraBarcode VARCHAR(255), PesoBalanca DOUBLE DEFAULT 0,
  RG VARCHAR(50), InputDados VARCHAR(255), Aplicador INT DEFAULT 0, IdOrdemProd INT DEFAULT 0,
  QtEmbalagem DOUBLE DEFAULT 0, IdPallet INT DEFAULT 0, PalletFechado INT DEFAULT 0,
  idProduto INT DEFAULT 0, Vendido INT DEFAULT 0, IdClientes INT DEFAULT 0, idLocale INT DEFAULT 0,
  Utente VARCHAR(100), idTerminal INT DEFAULT 0, DataHoraLeitura DATETIME,
  xLinhaMecalux INT DEFAULT 0, LoteProd VARCHAR(50), VencProd VARCHAR(50), xCodigo VARCHAR(100),
  vistomecalux INT DEFAULT 0
);

-- generated label ZPL per unit
CREATE TABLE IF NOT EXISTS producaotempzpl (idproducao INT, CodZPL LONGTEXT);

CREATE TABLE IF NOT EXISTS Estoque (
  idEstoque INT AUTO_INCREMENT PRIMARY KEY,
  datahora DATETIME, Etiqueta VARCHAR(50), Peso DOUBLE DEFAULT 0, IdProduto INT DEFAULT 0,
  IdLocale INT DEFAULT 0, idPallet INT DEFAULT 0, Conferido INT DEFAULT 0, Quant INT DEFAULT 0
);

CREATE TABLE IF NOT EXISTS EstoqueVendido (
  Etiqueta VARCHAR(50)
);

-- Pallets (J37-J40)
CREATE TABLE IF NOT EXISTS Pallet (
  idPallet INT AUTO_INCREMENT PRIMARY KEY,
  DataHora DATETIME, RGPallet VARCHAR(50), IdOrdemProd INT DEFAULT 0,
  PesoTotal DOUBLE DEFAULT 0, PesoLiq DOUBLE DEFAULT 0, QtCaixas INT DEFAULT 0, Fechado INT DEFAULT 0,
  DataHoraPrint DATETIME, scriptZPL LONGTEXT
);

-- Rejects (RegistraRejeito, J43)
CREATE TABLE IF NOT EXISTS Rejeitadas (
  idRejeitadas INT AUTO_INCREMENT PRIMARY KEY,
  DataHora DATETIME, CodigoPequeno VARCHAR(255), MotivoRejeito VARCHAR(255)
);

-- Archive of finished orders and old rejects (J3, ArquivaDadosAnt)
CREATE TABLE IF NOT EXISTS ProducaoArc (
  idProducao INT, DataHora DATETIME, Etiqueta VARCHAR(50), Quant INT DEFAULT 0, NoLeitura INT DEFAULT 0,
  Temperatura DOUBLE DEFAULT 0, SerialLido VARCHAR(100), Conferido INT DEFAULT 0,
  Mercado VARCHAR(50), LeituraBarcode VARCHAR(255), PesoBalanca DOUBLE DEFAULT 0,
  RG VARCHAR(50), InputDados VARCHAR(255), Aplicador INT DEFAULT 0, IdOrdemProd INT DEFAULT 0,
  QtEmbalagem DOUBLE DEFAULT 0, IdPallet INT DEFAULT 0, PalletFechado INT DEFAULT 0,
  idProduto INT DEFAULT 0, Vendido INT DEFAULT 0, IdClientes INT DEFAULT 0, idLocale INT DEFAULT 0,
  Utente VARCHAR(100), idTerminal INT DEFAULT 0, DataHoraLeitura DATETIME
);

CREATE TABLE IF NOT EXISTS ProducaoZPL (
  Etiqueta VARCHAR(50), CodZPL LONGTEXT
);

CREATE TABLE IF NOT EXISTS RejeitadasArc (
  DataHora DATETIME, CodigoPequeno VARCHAR(255), MotivoRejeito VARCHAR(255)
);

-- Event log (RegistraLog); Tipo, Evento, Descricao are its first three arguments
CREATE TABLE IF NOT EXISTS Logs (
  idLogs INT AUTO_INCREMENT PRIMARY KEY,
  DataHora DATETIME, Tipo VARCHAR(50), Evento VARCHAR(255), Descricao TEXT, Utente VARCHAR(100)
);

-- Automatic start queue and users (J18)
-- statusExecucao: 1 pending, 2 taken
CREATE TABLE IF NOT EXISTS startproducao (
  idStartProducao INT AUTO_INCREMENT PRIMARY KEY,
  IdOrdemProd INT DEFAULT 0, Usuario VARCHAR(50), statusExecucao INT DEFAULT 1, datahora DATETIME
);

CREATE TABLE IF NOT EXISTS usuarios (
  usuario VARCHAR(50) NOT NULL PRIMARY KEY,
  nivel INT DEFAULT 0
);

-- Mecalux warehouse pallet records (J54); idMecaLux is the 18-digit serial
CREATE TABLE IF NOT EXISTS mecalux (
  idMecaLux INT AUTO_INCREMENT PRIMARY KEY,
  DataHora DATETIME, codigo VARCHAR(100), quant INT DEFAULT 0, um VARCHAR(10),
  lote VARCHAR(50), vencimento VARCHAR(50), StaStatus VARCHAR(20)
);

CREATE TABLE IF NOT EXISTS MecaluxXML (
  idMecaLux INT, CodXML LONGTEXT
);
